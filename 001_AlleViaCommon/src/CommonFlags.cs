namespace AlleVia.Common
{
    /// <summary>
    /// Kontener klasy zawierającej flagi konfiguracyjne, dla bieżącej aplikacji/wersji/lokalizacji.
    /// </summary>
    public static class CommonFlags
    {
        /// <summary>
        /// Flaga wykrywająca czy aplikacja uruchomiona jest w trybie debugowania. Możliwe jest podłączenie debuggera do aplikacji pracującej w trybie wydania.
        /// </summary>
        public static bool DEBUG = false;

        /// <summary>
        /// Prefiks nazwy aplikacji używany w śledzonych zdarzeniach (logowane jako Event_ApplicationPrefix/Name), rejestrze, katalogach ustawień/logów itp.
        /// </summary>
        public static string ApplicationPrefix = "";

        /// <summary>
        /// Prefiks pluginu plugin używany w śledzonych zdarzeniach np. klasyfikacja błędów wyjątków event_plg[name]_exception" (logowane jako Event_ApplicationPluginPrefix/Name)
        /// </summary>
        public const string ApplicationPluginPrefix = "plg";
    }
}

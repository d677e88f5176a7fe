namespace AlleVia.Common.Base
{
    /// <summary>
    /// A runnable function.
    /// </summary>
    public interface IFunction<TResult>
    {
        TResult Execute();
    }
}

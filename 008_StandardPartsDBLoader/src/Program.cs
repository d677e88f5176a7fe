/*
 * Command-line tool that checks its arguments, connects to the standard parts environment under a
 * license, and then does one of two things: it reports whether the standard parts database is
 * empty, or it loads that database from the install database for a given language, catalogue and
 * set of norms. Main turns each outcome into an integer exit code. ConnectToStdParts initializes
 * the core, checks the CAD version and gets the license, storing it in the static _lic that Main's
 * finally block releases. Error text collects in errMsg and is logged once in finally.
 */
using System;
using SMAP6.Base;
using SMAP6.Base.DB.Executive;
using SMAP6.Base.Licensing;
using SMAP6.Utilities;
using AlleVia.Common;
using System.Collections.Generic;
using InstallDBCommon;

namespace StandardPartsDBLoader
{
    class Program
    {
        //Required parameters:
        //arg0 = language integer (ex. 1 = English)
        //arg1 = Category (PIPING or MACHINERY)
        //arg2 = Norm(s)

        internal static LicenseClient _lic;
        /// <summary>
        /// Exit codes: 1 after a load, 0 or -10 for the "empty" query (empty or not), -1 to -5 for
        /// argument problems, -100 for a TransformException and -1000 for any other exception.
        /// </summary>
        static int Main(string[] args)
        {
            string errToThrow = null;
            string errMsg = null;
            int ret;
            try
            {
                // Logging must be set up first because the finally block writes errMsg through
                // LoggerUtils.
                LoggerUtils.Init(typeof(Program), "StandardPartsDBLoaderErrLog.txt");

                switch (args.Length)
                {
                    case 1:
                        // The comparison ignores case, so "EMPTY" also matches. Any other single
                        // argument falls to default and returns -1.
                        if (String.Compare("empty", args[0], true) == 0)
                        {
                            bool ok = ConnectToStdParts(out errToThrow);
                            if (!ok)
                                throw new TransformException(errToThrow);
                            ret = DBUtils.IsDbEmpty() ? 0 : -10;
                        }
                        else
                            goto default;
                        break;
                    case 3:
                        int lang;
                        // For example, "1" parses to lang 1, while "en" fails and returns -2.
                        if (Int32.TryParse(args[0], out lang) == false)
                        {
                            errMsg = Singleton<LRS>.Instance["dblLanguageArgumentParse", "#Language argument cannot be parsed."];
                            ret = -2;
                            break;
                        }
                        // Only values 1 through 14 are accepted, so "15" returns -3.
                        if (lang < 1 || lang > 14)
                        {
                            errMsg = string.Format(Singleton<LRS>.Instance["dblLanguageArgumentValue", "#Provided language command line argument value '{0}' is not valid."], lang);
                            ret = -3;
                            break;
                        }

                        //Category = PIPING or MACHINERY
                        List<int> partsClassIds = null;

                        CATALOGUES catalogue;
                        // The text is upper-cased so "piping" parses. A value that parses but is
                        // neither MACHINERY nor PIPING leaves partsClassIds null.
                        if (Enum.TryParse(args[1].ToUpper(), out catalogue))
                        {
                            if (catalogue == CATALOGUES.MACHINERY)
                                partsClassIds = new List<int>(Constants.MachineryCatalogItems);
                            else if (catalogue == CATALOGUES.PIPING)
                                partsClassIds = new List<int>(Constants.PipingCatalogItems);
                        }
                        else
                        {
                            errMsg = Singleton<LRS>.Instance["dblCatalogueArgumentValue", "#Category command line argument value is not valid."];
                            ret = -4;
                            break;
                        }

                        List<int> idNorms = null;
                        // Empty entries are dropped, so "A,,B" yields two names and "," yields
                        // none, which returns -5. Split never returns null, so the length check is
                        // what decides.
                        string[] norms = args[2].Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                        if (norms != null && norms.Length > 0)
                        {
                            foreach (string n in norms)
                            {
                                // Enum.Parse throws for a name that is not in ID_NORMS; that
                                // exception reaches the general catch and the tool exits with
                                // -1000.
                                int idNorm = (int)Enum.Parse(typeof(ID_NORMS), n.ToUpper(), true);
                                if (Enum.IsDefined(typeof(ID_NORMS), idNorm))
                                {
                                    if (idNorms == null)
                                        idNorms = new List<int>();
                                    idNorms.Add(idNorm);
                                }
                            }
                        }
                        else
                        {
                            errMsg = Singleton<LRS>.Instance["dblNormArgumentValue", "#Norm command line argument value is not valid."];
                            ret = -5;
                            break;
                        }

                        // The connection is made only after every argument has passed its check,
                        // so argument errors never acquire a license.
                        bool ok2 = ConnectToStdParts(out errToThrow);
                        if (!ok2)
                            throw new TransformException(errToThrow);

                        // The named instance is created and the install DB connection is tested
                        // before the load, which reads from that database.
                        LocalDbSupport.CreateNamedInstanceST();
                        DBUtils.TestInstallDbByNameAndDefaultPathConnection();

                        DBUtils.LoadStandardPartsDbFromInstallDb(
                            lang,
                            Settings.StandardFolder,
                            partsClassIds,
                            idNorms);

                        LoggerUtils.WriteLog(Singleton<LRS>.Instance["dblDBConversionOK", "DB Conversion done OK."], true);
                        // This line is reached only when the load call returns without throwing.
                        ret = 1;
                        break;
                    default:
                        errMsg = Singleton<LRS>.Instance["dblRequiredArgumentsMissing", "#Required command line arguments missing."];
                        ret = -1;
                        break;
                }
            }
            catch (TransformException ex)
            {
                // When the version check fails, the exception message is empty, but the prefix
                // still makes errMsg non-empty, so it is logged.
                errMsg = string.Format("QuickDBLoaderException:{0}{1}", Environment.NewLine, ex.Message);
                ret = -100;
            }
            catch (Exception ex)
            {
                errMsg = ex.Message;
                ret = -1000;
            }
            finally
            {
                if (!string.IsNullOrEmpty(errMsg))
                    LoggerUtils.WriteLog(errMsg, true);
                try
                {
                    // _lic is null when ConnectToStdParts never ran. The empty catch swallows that
                    // error and any release failure, so the exit code already chosen stands.
                    _lic.ReleaseLicense();
                }
                catch
                {

                }
            }
            return ret;
        }
        /// <summary>
        /// Returns false with a localized message in checkErr on license or start-check failures.
        /// On a failed CAD version check it returns false with checkErr left empty.
        /// </summary>
        static bool ConnectToStdParts(out string checkErr)
        {
            checkErr = String.Empty;

            Core.CommonInit();

            if (!AppStarter.CheckCADVersion(true))
                return false;

            // _lic is assigned before the license checks so that Main's finally block can still
            // release it when they fail.
            _lic = new LicenseClient();

            try
            {
                string[] msgs = _lic.CatLicInfo(true);
                // An empty message array counts as no license. Throwing here sends it to the same
                // catch as a failing CatLicInfo call.
                if (msgs.Length == 0)
                    throw new Exception("No valid license for Smap3D Standard Parts catalogues.");
            }
            catch (Exception)
            {
                checkErr = Singleton<LRS>.Instance["strLicNotValidRegistration", "#<strLicNotValidRegistration>"];
                return false;
            }

            if (!AppStarter.StartCheck(_lic, true, true, "Quick DB Loader"))
            {
                checkErr = Singleton<LRS>.Instance["strIniQuickDbLoaderFailed", "#<strIniQuickDbLoaderFailed>"];
                return false;
            }

            return true;
        }
    }
}

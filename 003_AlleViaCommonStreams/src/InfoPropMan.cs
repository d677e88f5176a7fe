/*
 * Keeps the characteristics of a model, their names per language and their values per part
 * (variant) in a PropertyDataSet whose Type, Lang, Part and Val tables are keyed by characteristic
 * index iProp, language, part index iPart and value index iVal. Type-level reads and writes go
 * through rowType, part-level writes through rowPart and extra-value writes through rowVal, and
 * each of these adds a row when none exists, so touching an unknown index can grow the tables.
 * GetItem gathers one characteristic and one part into a PropItem, SetItem writes one back, and
 * RemoveItem deletes an index and renumbers the later ones. Serialize moves the dataset in either
 * the 5.5 table-by-table form or the newer whole-dataset form. Check validates names and part
 * values and reports problems through the trace log.
 */
using System;
using System.Data;
using System.Linq;
using AlleVia.Common.Streams.Datasets;
using System.Diagnostics;
using System.Collections;

namespace AlleVia.Common.Streams
{
    /// <summary>
    /// InfoPropMan Manager class
    /// </summary>
    public class InfoPropMan : IDisposable, ISerializableStream, IMultiLang,
          IMultiVar, IItemStream
    {
        /// <summary>
        /// bHeaderOnly makes Serialize leave the Part data out: the 5.5 form skips that table, and
        /// the newer form handles only Type and Lang. bOriginal, when true, stops Serialize from
        /// remapping characteristic GUIDs through the conversion table.
        /// </summary>
        internal bool bHeaderOnly = false, bOriginal = false;
        /// <summary>
        /// Language.NONE means no language has been chosen yet; the Lang getter then takes the
        /// current LRS language and stores it.
        /// </summary>
        protected Language m_lang = Language.NONE;
        /// <summary>
        /// Selected part index for IMultiVar; it starts at 0 without being checked against the Part
        /// table.
        /// </summary>
        int m_var = 0;

        /// <summary>
        /// Backing dataset used by every member; Dispose sets it to null, so any later call that
        /// reaches it throws NullReferenceException.
        /// </summary>
        public PropertyDataSet pds;

        #region "Constructors"

        public InfoPropMan()
        {
            pds = new PropertyDataSet();
        }

        /// <summary>
        /// Keeps a reference to the given dataset rather than making a new one, so edits made
        /// through this manager appear in the caller's dataset, and Dispose disposes it.
        /// </summary>
        internal InfoPropMan(PropertyDataSet pds)
        {
            this.pds = pds;
        }
        #endregion

        #region IDisposable Members

        public void Dispose()
        {
            // The null check and reset let Dispose run more than once, which happens when the
            // finalizer calls it after an explicit Dispose.
            if (pds != null)
            {
                pds.Dispose();
                pds = null;
            }
        }

        #endregion

        /// <summary>
        /// Calls Dispose during finalization, so pds is disposed even when the caller never
        /// disposed this manager.
        /// </summary>
        ~InfoPropMan()
        {
            Dispose();
        }

        /// <summary>
        /// Writes the exception to the shared LangTrace under the Exceptions category, with its
        /// type name and message; callers use it to report problems without throwing.
        /// </summary>
        protected void Log(Exception ex, TraceEventType evType = TraceEventType.Error)
        {
            Singleton<LangTrace>.Instance.TraceEvent(evType, ex,
                "Exceptions", ex.GetType().Name, ex.Message);
        }

        /// <summary>
        /// Returns false when there are no characteristics, when any item of part 0 fails its own
        /// Check in any language, or when a name repeats within one language. Parts with identical
        /// value sets are only logged and do not change the result.
        /// </summary>
        public bool Check()
        {
            bool bOk = false;
            // With no Type rows nothing else can be checked, so the method stops here.
            if (pds.Type.Count < 1)
            {
                Log(new NoCharacteristicException(), TraceEventType.Error);
                return false;
            }
            bOk = true;
            foreach (Language l in Langs)
            {
                // A fresh table for each language, so the same name in two different languages is
                // allowed; empty names are never compared.
                System.Collections.Hashtable names = new System.Collections.Hashtable();
                for (int i = 0; i <= nPropSum - 1; i++)
                {
                    if (!GetItem(i, 0, l).Check())
                        bOk = false;
                    if (strName(l, i).Length > 0)
                    {
                        if (names.ContainsKey(strName(l, i)))
                        {
                            Log(new DuplicateCharNameException(strName(l, i), l), TraceEventType.Error);
                            bOk = false;
                        }
                        else
                        {
                            names.Add(strName(l, i), i);
                        }
                    }
                }
            }

            // Each part gets a signature made of the display values of its visible,
            // non-alternative characteristics joined with '|', and two parts with the same
            // signature are reported. For example, if parts 0 and 2 both give '10|red|', the log
            // gets "'10|red|' [#2 x #0]".
            if (nPartCount > 1)
            {
                Hashtable dict = new Hashtable();
                for (int iPart = 0; iPart <= (int)nPartCount - 1; iPart++)
                {
                    string sig = "";
                    for (int i = 0; i <= nPropSum - 1; i++)
                    {
                        PropItem pi = GetItem(i, iPart, Singleton<LRS>.Instance.Language);
                        // When the model has a single characteristic, that characteristic is used
                        // even if it is flagged alternative or invisible.
                        if (!Convert.ToBoolean(pi.nFlags & (PROP_FLAG.ALTERNATIVE | PROP_FLAG.INVISIBLE)) || (nPropSum == 1))
                            sig += pi.strDisplayValue() + "|";
                    }
                    // A part whose characteristics are all excluded gives an empty signature and
                    // is not compared.
                    if (sig.Length > 0)
                    {
                        if (dict.ContainsKey(sig))
                            Log(new DuplicateCharValuesException("'" + sig + "' [#" +
                                iPart + " x " + Convert.ToString(dict[sig]) + "]"), TraceEventType.Error);
                        else
                            dict.Add(sig, "#" + iPart);
                    }
                }
            }

            return bOk;
        }

        public bool IsClassSupported(PROP_CLASS pc)
        {
            switch (pc)
            {
                case PROP_CLASS.SMAP:
                case PROP_CLASS.SMAPVAR:
                case PROP_CLASS.SMAPINT:
                case PROP_CLASS.SMAPVECT:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// On READ the dataset is cleared first, so loaded rows do not mix with existing ones.
        /// Streams at version 5.5 or below hold three separate tables in the order Type, Part,
        /// Lang, and reading and writing must use that same order; later versions hold the dataset
        /// as a whole.
        /// </summary>
        public void Serialize(StreamMan sm)
        {
            if (sm.Mode == StreamAccess.READ)
                pds.Clear();

            if (sm.StreamVersion.CompareTo(new Version(5, 5)) <= 0)
            {
                StreamVersionInfo.ser55.SerializeDataTable(pds.Type, sm);
                // In header-only mode the Part table is passed over with SkipDataTable instead of
                // being loaded into pds.Part.
                if (!this.bHeaderOnly)
                    StreamVersionInfo.ser55.SerializeDataTable(pds.Part, sm);
                else
                    StreamVersionInfo.ser55.SkipDataTable(sm);
                StreamVersionInfo.ser55.SerializeDataTable(pds.Lang, sm);
            }
            else
            {

                if (!this.bHeaderOnly)
                    StreamVersionInfo.ser60.SerializeDataSet(pds, sm);
                else
                    StreamVersionInfo.ser60.SerializeDataSet(pds, sm, new string[]
                    { 
                        pds.Type.TableName,
                        pds.Lang.TableName
                    });
            }
            //КОСТЫЛЬ - конвертация GUID-ов характеристик из 55-го АИС-файла
            if (!this.bOriginal)
                foreach (PropertyDataSet.TypeRow typeRow in pds.Type)
                    try
                    {
                        // Each characteristic GUID found in the old column of CharGuidConv is
                        // replaced by its new value, and rows without a match keep their GUID. An
                        // exception for one row is swallowed, so the remaining rows are still
                        // converted.
                        OldStreamSet.CharGuidConvRow row = OldStreamMan.oss.CharGuidConv.FindByguidOld(typeRow.guidProp);
                        if (row != null)
                            typeRow.guidProp = row.guidNew;
                    }
                    catch (Exception ex)
                    {

                    }
        }

        #region IMultiLang Members

        /// <summary>
        /// The setter accepts only a language that has at least one Lang row and throws
        /// ArgumentOutOfRangeException otherwise; the getter never validates the stored value.
        /// </summary>
        public Language Lang
        {
            get
            {
                if (m_lang == Language.NONE)
                    m_lang = Singleton<LRS>.Instance.Language;
                return m_lang;
            }
            set
            {
                if (!HasLang(value))
                    throw new ArgumentOutOfRangeException();
                m_lang = value;
            }
        }

        /// <summary>
        /// Looks up the (iProp, language) key in the Lang table; any exception is turned into
        /// false.
        /// </summary>
        public bool HasLang(int iProp, Language nLangID)
        {
            try
            {
                return (this.pds.Lang.FindByiPropiLangID(iProp, (int)nLangID) != null);
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary>
        /// True when any characteristic has a name row in this language; the filter uses the enum's
        /// integer value.
        /// </summary>
        public bool HasLang(Language nLangID)
        {
            try
            {
                return (this.pds.Lang.Select("iLangID = " + (int)nLangID).Length != 0);
            }
            catch (Exception ex)
            {

            }
            return false;
        }

        
        /// <summary>
        /// Deletes every name row of the language. The AcceptChanges that follows runs on the whole
        /// dataset, so it also commits any other pending changes in every table.
        /// </summary>
        public void RemoveLang(Language nLangID)
        {
            foreach (DataRow r in this.pds.Lang.Select("iLangID=" + (int)nLangID))
                r.Delete();
            this.pds.AcceptChanges();
        }
      
        /// <summary>
        /// Distinct language codes in the order they first appear among the Lang rows; the array is
        /// empty when no names exist.
        /// </summary>
        public Language[] Langs
        {
            get
            {
                return pds.Lang.Select(r => r.iLangID).Distinct().Cast<Language>().ToArray();
            }
        }


        /// <summary>
        /// Picks a language in this order: the current LRS language, then SMAPInfo.DefaultLanguage,
        /// then the first entry of Langs. With no Lang rows at all, Langs[0] throws, the exception
        /// is caught, and NONE is returned.
        /// </summary>
        public Language AnyLang
        {
            get
            {
                try
                {
                    if (HasLang(Singleton<LRS>.Instance.Language))
                        return Singleton<LRS>.Instance.Language;
                    if (HasLang(SMAPInfo.DefaultLanguage))
                        return SMAPInfo.DefaultLanguage;
                    return Langs[0];
                }
                catch (Exception ex)
                {

                }
                return Language.NONE;
            }

        }
        #endregion

        #region IMultiVar Members

        /// <summary>
        /// The setter throws a plain Exception for a part index that has no Part row; the getter
        /// returns the stored index unchanged.
        /// </summary>
        public int Var
        {
            get { return m_var; }
            set
            {
                if (!HasVar(value))
                    throw new Exception();
                m_var = value;
            }
        }

        /// <summary>
        /// True when any characteristic has a Part row with this iPart.
        /// </summary>
        public bool HasVar(int id_var)
        {
            try
            {
                return (this.pds.Part.Select("iPart = " + id_var).Length != 0);
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        #endregion

        #region "Prop Reader/Writers"


        /// <summary>
        /// PropItem by iProp and iPart, named in the current language
        /// </summary>
        public PropItem GetItem(int iProp, int iPart)
        {
            // Names the item in the current LRS language, not in this instance's Lang property.
            return GetItem(iProp, iPart, Singleton<LRS>.Instance.Language);
        }

        /// <summary>
        /// Возвращает PropItem по iProp, iPart и nLangID
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код части (вариант)</param>
        /// <param name="nLangID">Язык названия характеритики</param>
        /// <returns>Структура PropItem</returns>
        public PropItem GetItem(int iProp, int iPart, Language nLangID)
        {
            PropItem MyProp = new PropItem(iProp, iPart, nLangID);

            MyProp.iProp = iProp;
            MyProp.m_nUnitClass = this.nUnitClass(iProp);
            MyProp.m_nUnit = this.nUnit(iProp);
            MyProp.strCustomUnit = this.strCustomUnit(iProp);
            MyProp.strVariable = this.strVariable(iProp);
            MyProp.m_nFlags = this.nPropFlags(iProp);
            MyProp.m_strLabel = this.strPropDesc(iProp);
            MyProp.nLangID = nLangID;
            try
            {
                MyProp.m_strName = this.strName(nLangID, iProp);
            }
            catch
            {
                MyProp.m_strName = "";
            }
            try
            {
                // Slot 0 receives both the string and the number; PropItem.setVal picks its
                // overload by the argument type.
                MyProp.setVal(this.strVal(iProp, iPart), 0);
            }
            catch
            {
                MyProp.setVal("", 0);
            }

            try
            {
                MyProp.setVal(this.numVal(iProp, iPart), 0);
            }
            catch
            {
                MyProp.setVal(0, 0);
            }
            try
            {
                MyProp.setValFormat(this.nValFormat(iProp, iPart), 0);
            }
            catch
            {
                MyProp.setValFormat(VAL_FORMAT.COMMON, 0);
            }
            try
            {
                MyProp.bIsDefault = this.bIsDefault(iProp, iPart);
            }
            catch (Exception ex)
            {
                MyProp.bIsDefault = false;
            }
            try
            {
                MyProp.guidProp = guidProp(iProp);
            }
            catch
            {
                MyProp.guidProp = Guids.EMPTY_GUID;
            }

            // Extra values exist only for multi-value classes. Slot 0 came from the Part row
            // above, and slots 1 to nValSum-1 come from the Val table, so nValSum 3 reads iVal 1
            // and 2. These reads fall back to "", 0 and COMMON when a Val row does not exist.
            MyProp.nMultiValClass = nMultiValClass(iProp);
            if (MyProp.nMultiValClass != MULTI_VAL_CLASS.NO_MULTI)
            {
                MyProp.nValSum = nValSum(iProp);
                for (int i = 1; i <= MyProp.nValSum - 1; i++)
                {
                    MyProp.setVal(numVal(iProp, iPart, i), i);
                    MyProp.setVal(strVal(iProp, iPart, i), i);
                    MyProp.setValFormat(nValFormat(iProp, iPart, i), i);
                }
            }
            return MyProp;
        }

        /// <summary>
        /// Установка значения PropItem по iProp, iPart и nLangID
        /// </summary>
        /// <param name="pi">Экземпляр PropItem</param>
        public void SetItem(PropItem pi)
        {
            this.setUnitClass(pi.iProp, pi.m_nUnitClass);
            this.setUnit(pi.iProp, pi.m_nUnit);
            this.setCustomUnit(pi.iProp, pi.m_strCustomUnit);
            this.setVariable(pi.iProp, pi.strVariable);
            this.setPropFlags(pi.iProp, pi.m_nFlags);
            this.setPropDesc(pi.iProp, pi.m_strLabel);
            // An item with language NONE writes no name row.
            if (pi.nLangID != Language.NONE)
            {
                this.setName(pi.nLangID, pi.iProp, pi.m_strName);
            }

            // These calls pass the part index first and the characteristic second. The setters
            // forward to rowPart and rowVal with that pair reversed, so the row written is the one
            // keyed by pi.iProp and pi.iPart.
            this.setVal(pi.iPart, pi.iProp, pi.strVal(0));
            this.setVal(pi.iPart, pi.iProp, pi.numVal(0));
            this.setValFormat(pi.iPart, pi.iProp, pi.nValFormat(0));
            this.setDefault(pi.iPart, pi.iProp, pi.bIsDefault);
            this.setGuidProp(pi.iProp, pi.guidProp);

            this.setMultiValClass(pi.iProp, pi.nMultiValClass);
            if (pi.nMultiValClass != MULTI_VAL_CLASS.NO_MULTI)
            {
                this.setValSum(pi.iProp, pi.nValSum);
                // Only slots 1 to nValSum-1 go to the Val table; slot 0 was already written to the
                // Part row above.
                for (int i = 1; i <= pi.nValSum - 1; i++)
                {
                    this.setVal(pi.iPart, pi.iProp, i, pi.numVal(i));
                    this.setVal(pi.iPart, pi.iProp, i, pi.strVal(i));
                    this.setValFormat(pi.iPart, pi.iProp, i, pi.nValFormat(i));
                }
            }
        }

        /// <summary>
        /// Appends pi as a new characteristic. Its index becomes the current Type row count, which
        /// is the next free index as long as indices run 0 to count-1 without gaps.
        /// </summary>
        public void AddItem(ref PropItem pi)
        {
            pi.iProp = nPropSum;
            SetItem(pi);
        }

        /// <summary>
        /// Creates and stores a text characteristic in the given part, with the default unit, no
        /// multi-values, no flags and COMMON format. A NONE language becomes the current LRS
        /// language, so SetItem also writes a name row in that language; the Type row it creates
        /// raises nPropSum by one.
        /// </summary>
        public PropItem NewItem(int iPart = 0, Language nLangID = Language.NONE)
        {
            PropItem pi = new PropItem((int)nPropSum, 0, Language.NONE);
            pi.nUnitClass = UNIT_CLASS.TEXT;
            pi.nUnit = UNIT.DEFAULT_UNIT;
            pi.nMultiValClass = MULTI_VAL_CLASS.NO_MULTI;
            pi.m_nFlags = PROP_FLAG.NONE;
            if (nLangID == Language.NONE)
                nLangID = Singleton<LRS>.Instance.Language;
            pi.nLangID = nLangID;
            pi.iPart = iPart;
            pi.setValFormat(VAL_FORMAT.COMMON, 0);
            this.SetItem(pi);
            return pi;
        }

        /// <summary>
        /// Удаляет характеристику
        /// </summary>
        /// <param name="pi">Экземпляр PropItem</param>
        public void RemoveItem(PropItem pi)
        {
            int first_id = pi.iProp + 1;
            int last_id = (int)this.nPropSum - 1;
            this.pds.Type.FindByiProp(pi.iProp).Delete();

            for (int j = first_id; j <= last_id; j++)
                this.pds.Type.FindByiProp(j).iProp--;
            this.pds.Type.AcceptChanges();

            // The Lang, Part and Val tables are edited through their DefaultView RowFilter. That
            // filter is shared state and stays set to the last value used here when the method
            // returns.
            this.pds.Lang.DefaultView.RowFilter = "iProp = " + pi.iProp;

            // Deleting at position 0 again and again removes the filtered rows one by one, because
            // a deleted row drops out of the view.
            while (this.pds.Lang.DefaultView.Count > 0)
            {
                this.pds.Lang.DefaultView.Delete(0);
            }

            for (int j = first_id; j <= last_id; j++)
            {
                this.pds.Lang.DefaultView.RowFilter = "iProp = " + j;
                foreach (DataRowView r in this.pds.Lang.DefaultView)
                    ((PropertyDataSet.LangRow)r.Row).iProp--;
            }
            this.pds.Lang.AcceptChanges();

            pds.Part.DefaultView.RowFilter = "iProp = " + pi.iProp;

            while (this.pds.Part.DefaultView.Count > 0)
            {
                this.pds.Part.DefaultView.Delete(0);
            }


            for (int j = first_id; j <= last_id; j++)
            {
                this.pds.Part.DefaultView.RowFilter = "iProp = " + j;
                foreach (DataRowView r in this.pds.Part.DefaultView)
                    ((PropertyDataSet.PartRow)r.Row).iProp--;
            }
            this.pds.Part.AcceptChanges();

            pds.Val.DefaultView.RowFilter = "iProp = " + pi.iProp;
            while (pds.Val.DefaultView.Count > 0)
                pds.Val.DefaultView.Delete(0);


            for (int j = first_id; j <= last_id; j++)
            {
                pds.Val.DefaultView.RowFilter = "iProp = " + j;
                foreach (DataRowView r in this.pds.Val.DefaultView)
                    ((PropertyDataSet.ValRow)r.Row).iProp--;
            }
            this.pds.Val.AcceptChanges();
        }
        #endregion

        /// <summary>
        /// Wraps GetItem so that any exception is logged and null is returned instead of thrown.
        /// </summary>
        public PropItem this[int iProp, int iPart, Language nLangID]
        {
            get
            {
                try
                {
                    return GetItem(iProp, iPart, nLangID);
                }
                catch (Exception ex)
                {
                    Log(ex, TraceEventType.Error);
                    return null;
                }
            }
        }

        /// <summary>
        /// Finds the characteristic by its GUID and returns its part 0, named in the current LRS
        /// language.
        /// </summary>
        public PropItem this[string guidProp]
        {
            get
            {
                return this[this.FindPropGUID(guidProp), 0, Singleton<LRS>.Instance.Language];
            }
        }

        /// <summary>
        /// Returns the index of the first Type row whose GUID matches, or -1 when none does. Single
        /// quotes are doubled so the value stays one literal in the filter expression, and null is
        /// treated as an empty string. An error while evaluating the filter is rethrown as
        /// GuidNotFoundException.
        /// </summary>
        public int FindPropGUID(string guidProp)
        {
            try
            {
                PropertyDataSet.TypeRow[] r = (PropertyDataSet.TypeRow[])this.pds.Type.Select("guidProp='" + (guidProp ?? "").Replace("'", "''") + "'");
                return ((r != null && r.Length != 0) ? r[0].iProp : -1);
            }
            catch (Exception ex)
            {
                throw new GuidNotFoundException(GUID_TYPE.CHARACT, guidProp); ;
            }
        }

        #region "PropNames"

        /// <summary>
        /// Наименование характеристики в указанном языкe
        /// </summary>
        /// <param name="nLangID"></param>
        /// <param name="iProp"></param>
        /// <returns></returns>
        public string strName(Language nLangID, int iProp)
        {
            try
            {
                return this.pds.Lang.FindByiPropiLangID(iProp, (int)nLangID).strName;
            }
            catch (Exception ex)
            {
                return "";
            }
        }

        /// <summary>
        /// Наименование характеристики в указанном языке
        /// </summary>
        /// <param name="nLangID">Устанавливаемый язык</param>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="value">Устанавливаемое название</param>
        public void setName(Language nLangID, int iProp, string value, bool bForceKeepGUID = false)
        {
            PropertyDataSet.LangRow r = this.pds.Lang.FindByiPropiLangID(iProp, (int)nLangID);
            if (r == null)
            {
                r = this.pds.Lang.AddLangRow(iProp, (int)nLangID, "");
            }
            else
            {
                if (!bForceKeepGUID && r.strName.Length > 0 && (r.strName != value))
                    this.setGuidProp(iProp, Guids.EMPTY_GUID);
            }
            r.strName = value;
        }

        /// <summary>
        /// Adds a name row without first looking for an existing one, unlike setName, and never
        /// touches the GUID; a null name is stored as an empty string.
        /// </summary>
        public void AddLang(Language nLangID, int iProp, string strPropName)
        {
            if (strPropName == null) strPropName = "";
            pds.Lang.AddLangRow(iProp, (int)nLangID, strPropName);
        }

        /// <summary>
        /// Matches the exact name in the language given by this instance's Lang property and
        /// returns the GUID of the first match; throws UnknownCharException when nothing matches.
        /// </summary>
        public string GetGUIDByName(string strName)
        {
            PropertyDataSet.LangRow[] r = (PropertyDataSet.LangRow[])pds.Lang.Select("strName='" + (strName ?? "").Replace("'", "''") + "' AND iLangID=" + Convert.ToInt32(Lang));
            if (r.Length > 0)
                return pds.Type.FindByiProp(r[0].iProp).guidProp;
            else
                throw new UnknownCharException(strName);
        }

        /// <summary>
        /// Uses the same match as GetGUIDByName, but in the given language, and returns the
        /// characteristic index.
        /// </summary>
        public int GetIDByName(string strName, Language lang)
        {
            PropertyDataSet.LangRow[] r = (PropertyDataSet.LangRow[])pds.Lang.Select("strName='" + (strName ?? "").Replace("'", "''") + "' AND iLangID=" + Convert.ToInt32(lang));
            if (r.Length > 0)
                return r[0].iProp;
            else
                throw new UnknownCharException(strName);
        }
        #endregion

        #region "PropInfo"

        /// <summary>
        /// Adds a Type row for iProp filled with fixed default values and an empty GUID.
        /// </summary>
        public PropertyDataSet.TypeRow NewTypeRow(int iProp)
        {
            return this.pds.Type.AddTypeRow(iProp, -1, -1, "", "", Guids.EMPTY_GUID, 1, 1, 0, "");
        }

        /// <summary>
        /// Gets the row or creates it, so every getter and setter built on this method adds a Type
        /// row for an unknown index, which also raises nPropSum.
        /// </summary>
        protected PropertyDataSet.TypeRow rowType(int iProp)
        {
            PropertyDataSet.TypeRow tr = this.pds.Type.FindByiProp(iProp);
            if (tr == null)
                tr = NewTypeRow(iProp);
            return tr;
        }
        /// <summary>
        /// Количество характеристик модели
        /// </summary>
        public int nPropSum
        {
            get { return this.pds.Type.Rows.Count; }
            // Truncates the model by deleting the Type rows with index value and above; for
            // example, with 5 rows and value 3, rows 3 and 4 are removed. Lang, Part and Val rows
            // for those indices are left in place.
            set
            {
                for (int i = value; i <= this.pds.Type.Rows.Count - 1; i++)
                    this.pds.Type.FindByiProp(i).Delete();
                this.pds.Type.AcceptChanges();
            }
        }

        /// <summary>
        /// The variable type is derived from the unit class through UnitMan.
        /// </summary>
        public VAR_TYPE nVarType(int iProp)
        {
            return UnitMan.UnitClassVarType(nUnitClass(iProp));
        }
        /// <summary>
        /// Класс единициы измерения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        public UNIT_CLASS nUnitClass(int iProp)
        {
            return (UNIT_CLASS)this.rowType(iProp).nUnitClass;
        }
        /// <summary>
        /// Установка класса единициы измерения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="value">Устанавливаемый класс</param>
        public void setUnitClass(int iProp, UNIT_CLASS value)
        {
            // Changing a unit class that is not -1 to a different value clears the GUID; an
            // assignment made while the stored class is -1 does not.
            if ((this.rowType(iProp).nUnitClass != -1) && (this.rowType(iProp).nUnitClass != (int)value))
                this.setGuidProp(iProp, Guids.EMPTY_GUID);
            this.rowType(iProp).nUnitClass = (int)value;
        }
        /// <summary>
        /// Код единициы измерения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        public UNIT nUnit(int iProp)
        {
            return (UNIT)(short)this.rowType(iProp).nUnit;
        }
        /// <summary>
        /// Установка кода единициы измерения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="value">Устанавливаемый код</param>
        public void setUnit(int iProp, UNIT value)
        {
            this.rowType(iProp).nUnit = (short)value;
        }
        /// <summary>
        /// Нестандартное обозначение единиц измерения
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        public string strCustomUnit(int iProp)
        {
            return this.rowType(iProp).strCustomUnit;
        }
        /// <summary>
        /// Установка нестандартного обозначения единиц измерения
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="value">Устанавливаемое обозначение</param>
        public void setCustomUnit(int iProp, string value)
        {
            this.rowType(iProp).strCustomUnit = value;
        }
        /// <summary>
        /// Имя переменной
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        public string strVariable(int iProp)
        {
            return this.rowType(iProp).strVariable;
        }
        /// <summary>
        /// Установка имeни переменной
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="value">Устанавливаемое название</param>
        public void setVariable(int iProp, string value)
        {
            // The product is zero when either name is empty, and the sum is nonzero when either
            // name is not, so together they mean exactly one of the old and new names is empty,
            // which is a switch between constant and variable. Going from "" to "x" clears the
            // GUID, while going from "x" to "y" keeps it.
            if ((this.rowType(iProp).strVariable.Length * value.Length == 0) && (this.rowType(iProp).strVariable.Length + value.Length != 0))
                this.setGuidProp(iProp, Guids.EMPTY_GUID);
            this.rowType(iProp).strVariable = value;
        }
        /// <summary>
        /// Признак константности характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        public bool bIsConst(int iProp)
        {
            return strVariable(iProp).Length == 0;
        }
        /// <summary>
        /// GUID характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        public string guidProp(int iProp)
        {
            try
            {
                return this.rowType(iProp).guidProp;
            }
            catch
            {
                return Guids.EMPTY_GUID;
            }
        }
        /// <summary>
        /// Установка GUID указанной характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="value">Устнавливаемый GUID</param>
        public void setGuidProp(int iProp, string value)
        {
            this.rowType(iProp).guidProp = value;
        }
        /// <summary>
        /// Множественность значений характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        public MULTI_VAL_CLASS nMultiValClass(int iProp)
        {
            return (MULTI_VAL_CLASS)this.rowType(iProp).nMultiValClass;
        }
        /// <summary>
        /// Установка множественности значений характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="value">Устанавливаемый класс</param>
        public void setMultiValClass(int iProp, MULTI_VAL_CLASS value)
        {
            this.rowType(iProp).nMultiValClass = (short)value;
        }
        /// <summary>
        /// Количество значений характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        public int nValSum(int iProp)
        {
            return this.rowType(iProp).nValSum;
        }

        /// <summary>
        /// Установка количества значений характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="value">Устанавливаемое количество</param>
        public void setValSum(int iProp, int value)
        {
            this.rowType(iProp).nValSum = value;
        }
        #endregion

        #region "Parts"


        /// <summary>
        /// Количество вариантов модели
        /// </summary>
        public int nPartCount
        {
            // Counts parts as the Part rows of characteristic 0, so a part with no row for index 0
            // is not counted. It overwrites the Part table's DefaultView RowFilter, which
            // RemoveItem also sets.
            get
            {
                pds.Part.DefaultView.RowFilter = "iProp=0";
                return pds.Part.DefaultView.Count;
            }
        }

        /// <summary>
        /// NO_MULTI is split by bIsConst into SMAP or SMAPVAR; any multi-value class not listed
        /// throws NotSupportedException that includes the value.
        /// </summary>
        public PROP_CLASS nPropClass(int iProp)
        {
            switch (nMultiValClass(iProp))
            {
                case MULTI_VAL_CLASS.EMPTY:
                    return PROP_CLASS.EMPTY;
                case MULTI_VAL_CLASS.NO_MULTI:
                    if (bIsConst(iProp))
                        return PROP_CLASS.SMAP;
                    return PROP_CLASS.SMAPVAR;
                case MULTI_VAL_CLASS.INTERVAL:
                case MULTI_VAL_CLASS.VECTOR:
                    return PROP_CLASS.SMAPINT;
                default:
                    throw new NotSupportedException("mval=" + nMultiValClass(iProp));
            }
        }

        public PROP_FLAG nPropFlags(int iProp)
        {
            return (PROP_FLAG)rowType(iProp).nFlags;
        }

        public void setPropFlags(int iProp, PROP_FLAG value)
        {
            rowType(iProp).nFlags = (int)value;
        }

        public string strPropDesc(int iProp)
        {
            return rowType(iProp).strDesc;
        }

        public void setPropDesc(int iProp, string value)
        {
            rowType(iProp).strDesc = value;
        }

        public bool bHasVarChar(int iProp)
        {
            return (pds.Type.Select("strVariable <> ''").Length != 0);
        }

        /// <summary>
        /// Gets the (iProp, iPart) Part row or creates it; a new row starts with number 0, an empty
        /// string, format code 1 and the default flag off.
        /// </summary>
        protected PropertyDataSet.PartRow rowPart(int iProp, int iPart)
        {
            PropertyDataSet.PartRow pr = this.pds.Part.FindByiPropiPart(iProp, iPart);
            if (pr == null)
                pr = this.pds.Part.AddPartRow(iProp, iPart, 0, "", 1, false);
            return pr;
        }
        /// <summary>
        /// Строковое значение характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        public string strVal(int iProp, int iPart)
        {
            return this.pds.Part.FindByiPropiPart(iProp, iPart).strVal;
        }

        /// <summary>
        /// Установка строкового значения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="value">Устанавливаемое значение</param>
        public void setVal(int iProp, int iPart, string value)
        {
            this.rowPart(iPart, iProp).strVal = value;
        }
        /// <summary>
        /// Числовое значение характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <returns></returns>
        public double numVal(int iProp, int iPart)
        {
            return this.pds.Part.FindByiPropiPart(iProp, iPart).numVal;
        }
        /// <summary>
        /// Установка числового значения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="value">Устанавливаемое значение</param>
        public void setVal(int iProp, int iPart, double value)
        {
            this.rowPart(iPart, iProp).numVal = value;
        }
        /// <summary>
        /// Формат значения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        public VAL_FORMAT nValFormat(int iProp, int iPart)
        {
            return (VAL_FORMAT)pds.Part.FindByiPropiPart(iProp, iPart).nValFormat;
        }
        /// <summary>
        /// Установка формата значения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="value">Устанавливаемый формат</param>
        public void nValFormat(int iProp, int iPart, VAL_FORMAT value)
        {
            this.rowPart(iPart, iProp).nValFormat = (short)value;
        }
        /// <summary>
        /// Признак значения по умолчанию
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        public bool bIsDefault(int iProp, int iPart)
        {
            return this.pds.Part.FindByiPropiPart(iProp, iPart).bIsDef;
        }

        /// <summary>
        /// Задание признака значения по умолчанию
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="value">Устанавливаемое значение</param>
        public void setDefault(int iProp, int iPart, bool value)
        {
            this.rowPart(iPart, iProp).bIsDef = value;
        }
        /// <summary>
        ///        Добавление нового варианта
        /// </summary>
        /// <param name="iPart">код варианта</param>
        /// <param name="iProp">код характеристики</param>
        /// <param name="numVal">числовое значение</param>
        /// <param name="strVal">строковое значение</param>
        /// <param name="nValFormat">формат значения</param>
        /// <param name="bIsDefault">значение по умолчанию</param>
        public void AddPart(int iPart, int iProp, double numVal,
                   string strVal, VAL_FORMAT nValFormat = VAL_FORMAT.COMMON,
                   bool bIsDefault = false)
        {
            // Adds the row directly, without the lookup that the set methods do first.
            this.pds.Part.AddPartRow(iProp, iPart, numVal, strVal, (short)nValFormat, bIsDefault);
        }

        /// <summary>
        /// Gets the Val row of an extra value or creates it. Index 0 and below are rejected,
        /// because slot 0 lives in the Part row; a new row starts with number 0, an empty string
        /// and format code 1.
        /// </summary>
        protected PropertyDataSet.ValRow rowVal(int iProp, int iPart, int iVal)
        {
            if (iVal <= 0)
                throw new ArgumentException("iVal=0");
            PropertyDataSet.ValRow vr = this.pds.Val.FindByiPropiPartiVal(iProp, iPart, iVal);
            if (vr == null)
                vr = this.pds.Val.AddValRow(iProp, iPart, iVal, 0, "", 1);
            return vr;
        }
        /// <summary>
        /// Строковое значение характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="iVal">Код значения</param>
        public string strVal(int iProp, int iPart, int iVal)
        {
            try
            {
                if (iVal == 0)
                    return strVal(iProp, iPart);
                return this.pds.Val.FindByiPropiPartiVal(iProp, iPart, iVal).strVal;
            }
            catch (Exception ex)
            {
                return "";
            }
        }
        /// <summary>
        /// Установка строкового значения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="iVal">Код значения</param>
        /// <param name="value">Устанавливаемое значение</param>
        public void strVal(int iProp, int iPart, int iVal, string value)
        {
            if (value == null) value = "";
            if (iVal == 0)
            {
                this.rowPart(iPart, iProp).strVal = value;
            }
            else
                this.rowVal(iPart, iProp, iVal).strVal = value;
        }

        /// <summary>
        /// Числовое значение характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="iVal">Код значения</param>
        public double numVal(int iProp, int iPart, int iVal)
        {
            try
            {
                if (iVal == 0)
                    return numVal(iProp, iPart);
                return this.pds.Val.FindByiPropiPartiVal(iProp, iPart, iVal).numVal;
            }
            catch (Exception ex)
            {
                return 0;
            }
        }
        /// <summary>
        /// Установка числового значения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="iVal">Код значения</param>
        /// <param name="value">Устанавливаемое значение</param>
        public void setVal(int iProp, int iPart, int iVal, double value)
        {
            // Index 0 writes the Part row and higher indices write the Val row, each created when
            // it does not exist.
            if (iVal == 0)
            {
                this.rowPart(iPart, iProp).numVal = value;
            }
            else
                this.rowVal(iPart, iProp, iVal).numVal = value;
        }
        /// <summary>
        /// Установка строкового значения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="iVal">Код значения</param>
        /// <param name="value">Устанавливаемое значение</param>
        public void setVal(int iProp, int iPart, int iVal, string value)
        {
            if (iVal == 0)
            {
                this.rowPart(iPart, iProp).strVal = value;
            }
            else
                this.rowVal(iPart, iProp, iVal).strVal = value;
        }

        /// <summary>
        /// Формат значения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="iVal">Код значения</param>
        public VAL_FORMAT nValFormat(int iProp, int iPart, int iVal)
        {
            try
            {
                if (iVal == 0)
                    return nValFormat(iProp, iPart);
                return (VAL_FORMAT)this.pds.Val.FindByiPropiPartiVal(iProp, iPart, iVal).nValFormat;
            }
            catch (Exception ex)
            {
                return VAL_FORMAT.COMMON;
            }
        }
        /// <summary>
        /// Установка формата значения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="value">Устанавливаемый формат</param>
        public void setValFormat(int iProp, int iPart, VAL_FORMAT value)
        {
            setValFormat(iProp, iPart, 0, value);
        }
        /// <summary>
        /// Установка формата значения характеристики
        /// </summary>
        /// <param name="iProp">Код характеристики</param>
        /// <param name="iPart">Код варианта</param>
        /// <param name="iVal">Код значения</param>
        /// <param name="value">Устанавливаемый формат</param>
        public void setValFormat(int iProp, int iPart, int iVal, VAL_FORMAT value)
        {
            if (iVal == 0)
            {
                this.rowPart(iPart, iProp).nValFormat = (short)value;
            }
            else
                this.rowVal(iPart, iProp, iVal).nValFormat = (short)value;
        }
        /// <summary>
        ///        Добавление нового значения
        /// </summary>
        /// <param name="iPart">код варианта</param>
        /// <param name="iProp">код характеристики</param>
        /// <param name="iVal">код значения</param>
        /// <param name="numVal">числовое значение</param>
        /// <param name="strVal">строковое значение</param>
        /// <param name="nValFormat">формат значения</param>
        public void AddVal(int iPart, int iProp, int iVal, double numVal,
                   string strVal, VAL_FORMAT nValFormat = VAL_FORMAT.COMMON)
        {
            if (iVal == 0)
            {
                AddPart(iPart, iProp, numVal, strVal, nValFormat, false);
            }
            else this.pds.Val.AddValRow(iProp, iPart, iVal, numVal, strVal, (short)nValFormat);
        }
        #endregion

        #region "WrapperFunctions"
        /// <summary>
        /// Построить массив структур PropItem для данного варианта
        /// </summary>
        public PropItem[] PropItemArray(int iPart = 0)
        {
            // A positive iPart at or beyond nPartCount gives an empty array, for example iPart 2
            // when there are two parts; part 0 is always built, even when no Part rows exist.
            if ((iPart > 0) && (iPart >= nPartCount))
                return new PropItem[] { };
            PropItem[] pi = new PropItem[nPropSum];
            for (int i = 0; i <= nPropSum - 1; i++)
                pi[i] = GetItem(i, iPart, AnyLang);
            return pi;
        }
        #endregion
    }
}

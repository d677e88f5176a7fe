/*
 * Holds one property entry: its identity (property number, part, language), its definition (name,
 * label, unit class, unit, custom unit text, flags, single/interval/vector shape) and its value,
 * kept per element as a number, a text and a format, plus an optional variable name that makes it
 * non-constant. Text enters through setDisplayValueWithUnit or setDisplayValue, which split off
 * the unit, settle the shape and pass each element to UnitMan for parsing; strDisplayValue and
 * strDisplayValueWithUnit format it back through UnitMan. Element 0 lives in scalar fields and
 * later elements in parallel arrays allocated by nMultiValClass and nValSum, so the shape must be
 * set before any indexed write. Check validates name, custom unit, text value and variable name,
 * logging each problem as one of the exception types declared after the class.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;


namespace AlleVia.Common.Streams
{
    public class PropItem
    {
        //---------------------------------------------------------------------------
        // Внутренние переменные
        //
        // Идентификатор
        protected int m_iProp;                     // Свойство
        protected int m_iPart;                       // Часть
        protected Language m_nLangID; // Язык
        internal string m_guidProp; // GUID
        // Определение
        internal string m_strName = ""; // Имя
        internal string m_strLabel = ""; // Обозначение
        internal UNIT_CLASS m_nUnitClass = UNIT_CLASS.EMPTY; // Класс единицы измерения
        internal UNIT m_nUnit = UNIT.EMPTY_UNIT; // Единица измерения
        internal string m_strCustomUnit = ""; // Пользовательская единица измерения
        internal PROP_FLAG m_nFlags; // Тип свойства
        internal MULTI_VAL_CLASS m_nMultiValClass = MULTI_VAL_CLASS.EMPTY; // Тип значения
        // Значение
        protected string m_strVal = ""; // Строковое значение
        internal VAL_FORMAT m_nValFormat = VAL_FORMAT.EMPTY; // Формат строкового представления значения
        protected double m_numVal; // Числовое значение
        /// <summary>
        /// Set only while DetectMultival probes the interval and vector forms; setDisplayValue
        /// reads it to choose between rethrowing a failed interval parse and falling back to a
        /// single value.
        /// </summary>
        private bool bDetectingMultiVal;
        // Массивы значений для векторных/интервальных типов
        private double[] m_multiNumVal;
        private string[] m_multiStrVal;
        private VAL_FORMAT[] m_multiValFormat;

        // Переменная
        public string m_strVariable = ""; // Имя переменной
        internal bool m_bIsDefault;
        /// <summary>
        /// Correction factors for inch lengths and psi pressures, applied in numValSI: the getter
        /// multiplies the UnitMan SI result by them and the setter divides by them. inchComp is
        /// computed once through UnitMan when the type is initialized.
        /// </summary>
        private static double inchComp = UnitMan.ValueToUnit(0.0254d, UNIT_CLASS.LENGTH, UNIT.INCH_UNIT);
        private static double psiComp = 1.00028823d;

        //---------------------------------------------------------------------------
        // Идентификатор

        [Category("ID")]
        public virtual int iProp
        {
            get { return m_iProp; }

            set { m_iProp = value; }
        }

        [Category("ID")]
        public virtual int iPart
        {
            get { return m_iPart; }

            set { m_iPart = value; }
        }

        [Category("ID")]
        public virtual Language nLangID
        {
            get { return m_nLangID; }

            set { m_nLangID = value; }
        }

        [Category("ID")]
        public virtual string strName
        {
            get { return m_strName; }

            set { m_strName = value; }
        }

        [Category("ID")]
        public virtual string strFullName
        {
            get
            {
                // A variable property shows its variable after the name, for example name "Width"
                // with variable "w" gives "Width [w]"; a constant returns the bare name.
                string a = m_strName;
                if (bIsConst == false)
                    a = a + " [" + strVariable + "]";
                return a;
            }

            // Only the name is stored; any " [variable]" suffix in the assigned text simply
            // becomes part of the name.
            set { m_strName = value; }
        }

        [Category("ID")]
        public virtual string guidProp
        {
            get { return m_guidProp; }

            set { m_guidProp = value; }
        }


        // Определение

        [Category("Definition")]
        public VAR_TYPE nType
        {
            get
            {
                // The value type follows from the unit class alone; if UnitMan throws for it,
                // EMPTY is returned, which makes objValue return null and setValue throw.
                try
                {
                    return UnitMan.UnitClassVarType(nUnitClass);
                }

                catch (Exception)
                {
                    return VAR_TYPE.EMPTY;
                }
            }
        }

        [Category("Definition")]
        public virtual string strType
        {
            get
            {
                try
                {
                    // Falls back to the enum member name when UnitMan cannot name the type.
                    return UnitMan.TypeToString(nType);
                }

                catch
                {
                    return nType.ToString();
                }
            }
        }

        [Category("Definition")]
        public virtual PROP_CLASS nPropClass
        {
            get
            {
                // Reads the shape through nMultiValClass, so a string-typed property always counts
                // as NO_MULTI. Constant and variable are told apart by bIsConst; a variable
                // interval maps to the same SMAPVAR as a variable single value, and a vector has
                // no class and throws.
                var cVal = nMultiValClass;
                switch (cVal)
                {
                    case MULTI_VAL_CLASS.EMPTY:
                        {
                            return PROP_CLASS.EMPTY;
                            // " EMPTY "
                        }

                    case MULTI_VAL_CLASS.NO_MULTI:
                        {
                            if (bIsConst)
                            {
                                return PROP_CLASS.SMAP;
                                // "SMAP Const"
                            }
                            else
                            {
                                return PROP_CLASS.SMAPVAR;
                                // "SMAP Variable"
                            }
                        }

                    case MULTI_VAL_CLASS.INTERVAL:
                        {
                            if (bIsConst)
                            {
                                return PROP_CLASS.SMAPINT;
                                // "SMAP Interval Const"
                            }
                            else
                            {
                                return PROP_CLASS.SMAPVAR;
                                // "SMAP Interval Variable"
                            }
                        }

                    case MULTI_VAL_CLASS.VECTOR:
                        {
                            throw new NotSupportedException();
                        }

                    default:
                        {
                            throw new NotSupportedException("mval=" + nMultiValClass.ToString());
                        }
                }
            }
        }

        [Category("Definition")]
        public PROP_FLAG nFlags
        {
            get { return m_nFlags; }

            set { m_nFlags = value; }
        }

        [Category("Definition")]
        public string strLabel
        {
            get { return m_strLabel; }

            set { m_strLabel = value; }
        }


        // Единица измерения


        [Category("Unit")]
        public virtual UNIT_CLASS nUnitClass
        {
            get { return m_nUnitClass; }

            set
            {
                // When the class changes to a non-empty one that does not contain the current
                // unit, the unit is reset to DEFAULT_UNIT so class and unit stay consistent;
                // setting EMPTY or the same class leaves the unit as it is.
                if ((value == UNIT_CLASS.EMPTY | value == m_nUnitClass) == false && UnitMan.HasUnit(value, m_nUnit) == false)
                    m_nUnit = UNIT.DEFAULT_UNIT;
                m_nUnitClass = value;
            }
        }


        [Category("Unit")]
        public virtual string strUnitClass
        {
            // The setter goes through nUnitClass, so the unit reset above also applies to classes
            // set by name.
            get { return UnitMan.UnitClassToString(nUnitClass); }

            set { nUnitClass = UnitMan.UnitClassFromString(value); }
        }

        [Category("Unit")]
        public virtual UNIT nUnit
        {
            get
            {
                return m_nUnit;
            }

            set
            {
                if (value == UNIT.EMPTY_UNIT)
                {
                    m_nUnit = UNIT.EMPTY_UNIT;
                }
                else
                {
                    m_nUnit = value;
                }
            }
        }

        [Category("Unit")]
        public virtual string strCustomUnit
        {
            get { return m_strCustomUnit; }

            set { m_strCustomUnit = value; }
        }

        [Category("Unit")]
        public virtual string strUnit
        {
            get
            {
                // An empty unit hides the class; CUSTOM shows the stored custom text and every
                // other class is named by UnitMan.
                if ((nUnit == UNIT.EMPTY_UNIT))
                    return "";
                switch (nUnitClass)
                {
                    case UNIT_CLASS.EMPTY:
                        {
                            return "";
                        }

                    case UNIT_CLASS.CUSTOM:
                        {
                            return strCustomUnit;
                        }

                    default:
                        {
                            return UnitMan.UnitToString(nUnitClass, nUnit);
                        }
                }
            }

            set
            {
                // Empty text clears class, unit and custom text; "-" marks a text-valued property
                // with the default unit; anything else is looked up by UnitMan.
                if (string.IsNullOrEmpty(value))
                {
                    nUnitClass = UNIT_CLASS.EMPTY;
                    nUnit = UNIT.EMPTY_UNIT;
                    strCustomUnit = "";
                }
                else if (value.Equals("-"))
                {
                    nUnitClass = UNIT_CLASS.TEXT;
                    nUnit = UNIT.DEFAULT_UNIT;
                    strCustomUnit = "";
                }
                else
                {
                    try
                    {
                        // UnitMan writes the fields by reference, bypassing the nUnitClass setter
                        // and its unit reset.
                        UnitMan.UnitFromString(value, ref m_nUnitClass, ref m_nUnit);
                    }

                    catch (UnknownUnitException)
                    {
                        // Unknown unit text is kept as a custom unit instead of failing.
                        nUnitClass = UNIT_CLASS.CUSTOM;
                        nUnit = UNIT.CUSTOM_UNIT;
                    }

                    // The custom text is kept only for a custom unit, so a known unit leaves
                    // strCustomUnit empty.
                    if (nUnit == UNIT.CUSTOM_UNIT)
                    {
                        strCustomUnit = value;
                    }
                    else
                    {
                        strCustomUnit = "";
                    }
                }
            }
        }

        //------------------------
        // Значение


        protected string strDisplayValue(int iVal)
        {
            // When the element's format is NUMSTR its stored text is returned unchanged; otherwise
            // the typed value from objValue is formatted by UnitMan with this item's class and
            // unit and the element's own format. The two branches differ only in which accessor
            // overloads they call.
            if (iVal == 0)
            {
                if (nValFormat() == VAL_FORMAT.NUMSTR)
                    return strVal();
                return Convert.ToString(UnitMan.ValueToString(objValue(), nUnitClass, nUnit, nValFormat()));
            }
            else
            {
                if (nValFormat(iVal) == VAL_FORMAT.NUMSTR)
                    return strVal(iVal);
                return Convert.ToString(UnitMan.ValueToString(objValue(iVal), nUnitClass, nUnit, nValFormat(iVal)));
            }
        }

        /// <summary>
        /// Parses the display value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="iVal">The i value.</param>
        protected void setDisplayValue(string value, int iVal)
        {
            // The element's text is cleared first and refilled below only for NUMSTR values.
            // Without a known class and unit, UnitMan.ValueFromString guesses them from the text
            // and writes class, unit and format straight into the fields; those ref arguments are
            // filled before setValue runs, so setValue already converts by the guessed type. With
            // a known unit, a mismatch exception names the wanted class or unit, which is stored
            // before the same element is parsed again.
            setVal("", iVal);
            // для строкового. для числового обновится ниже
            if (iVal == 0)
            {
                // Одно значение
                if ((nUnitClass == UNIT_CLASS.EMPTY | nUnit == UNIT.EMPTY_UNIT))
                {
                    // Единица измерения ещё не задана -> гадаем
                    setValue(UnitMan.ValueFromString(value, ref m_nUnitClass, ref m_nUnit, ref m_nValFormat));
                }
                else
                {
                    // Пробуем использовать единицу измерения из this
                    try
                    {
                        // Parses with the current class and unit; the format found is written to
                        // m_nValFormat by reference.
                        setValue(UnitMan.ValueFromStringAndUnit(value, nUnitClass, nUnit, ref m_nValFormat));
                    }

                    catch (UnitClassMismatchException e)
                    {
                        // Не угадали класс единиц измерения -> повтор для определения правильной единицы измерения
                        nUnitClass = e.ucWant;
                        // Assigning the wanted class through nUnitClass may also reset the unit to
                        // DEFAULT_UNIT when the old unit does not belong to it, so the retry
                        // parses with a matching class and unit.
                        setDisplayValue(value, 0);
                        return;
                    }

                    catch (UnitMismatchException e)
                    {
                        // Не угадали единицу измерения -> повтор
                        nUnit = e.uWant;
                        // Same retry as above, for a wrong unit within the right class. It keeps
                        // index 0, so only this value is parsed again.
                        setDisplayValue(value, 0);
                        return;
                    }
                }

                // NUMSTR values also keep their original text, which strDisplayValue later returns
                // unformatted.
                if (nValFormat() == VAL_FORMAT.NUMSTR)
                    setVal(value);
            }

            else
            {
                // Интервальное или векторное значение
                VAL_FORMAT f;
                // For iVal above 0 the arrays must already exist (an interval, or a vector after
                // nValSum was set), since the writes index them directly; the format goes through
                // a local because it is reached only through nValFormat and setValFormat.
                if ((nUnitClass == UNIT_CLASS.EMPTY | nUnit == UNIT.EMPTY_UNIT))
                {
                    // Единица измерения ещё не задана -> гадаем
                    f = nValFormat(iVal);
                    // Class and unit guessed here belong to the whole item, so once both are set,
                    // later elements are parsed against the unit found for an earlier one.
                    setValue(UnitMan.ValueFromString(value, ref m_nUnitClass, ref m_nUnit, ref f), iVal);
                    setValFormat(f, iVal);
                }
                else
                {
                    // Пробуем использовать единицу измерения из this
                    try
                    {
                        VAL_FORMAT o = nValFormat(iVal);
                        setValue(UnitMan.ValueFromStringAndUnit(value, nUnitClass, nUnit, ref o), iVal);
                        setValFormat(o, iVal);
                    }

                    catch (UnitClassMismatchException e)
                    {
                        // Не угадали класс единиц измерения -> повтор для определения правильной единицы измерения
                        nUnitClass = e.ucWant;
                        // The retry keeps iVal, so only this element is parsed again with the
                        // corrected class.
                        setDisplayValue(value, iVal);
                        return;
                    }

                    catch (UnitMismatchException e)
                    {
                        // Не угадали единицу измерения -> повтор
                        nUnit = e.uWant;
                        setDisplayValue(value, iVal);
                        return;
                    }
                }

                if (nValFormat(iVal) == VAL_FORMAT.NUMSTR)
                    setVal(value, iVal);
            }
        }

        [Category("Value")]
        public virtual string strDisplayValue()
        {
            // The shape is read through nMultiValClass, so a string-typed property is shown as a
            // single value.
            var cVal = nMultiValClass;
            switch (cVal)
            {
                case MULTI_VAL_CLASS.EMPTY:
                    {
                        return "";
                    }

                case MULTI_VAL_CLASS.NO_MULTI:
                    {
                        return strDisplayValue(0);
                    }

                case MULTI_VAL_CLASS.INTERVAL:
                    {
                        var lo = strDisplayValue(0);
                        var up = strDisplayValue(1);
                        // Both bounds are formatted per element and combined with their numbers by
                        // SmapInterval, whose ToString gives the final text.
                        return new SmapInterval(numVal(0), lo, numVal(1), up).ToString();
                    }

                case MULTI_VAL_CLASS.VECTOR:
                    {
                        // Each element is appended with "; ", then the last semicolon is removed
                        // and ")" appended: elements a, b, c give "( a; b; c )", with a space
                        // inside both brackets.
                        if (nValSum == 0)
                            return "()";
                        var SB = new StringBuilder("( ");
                        for (int i = 0, loopTo = nValSum - 1; i <= loopTo; i++)
                            SB.Append(strDisplayValue(i) + "; ");
                        SB.Remove(SB.Length - 2, 1);
                        SB.Append(")");
                        return SB.ToString();
                    }

                default:
                    {
                        throw new NotSupportedException("mval=" + m_nMultiValClass.ToString());
                    }
            }
        }
        /// <summary>
        /// Sets the display value.
        /// </summary>
        /// <param name="value">The value.</param>
        public virtual void setDisplayValue(string value)
        {
            // Dispatches on the current shape. An EMPTY shape is settled here: text that
            // UnitMan.IsNumStr accepts becomes a single value, anything else goes to
            // DetectMultival.
            var mValClass = nMultiValClass;
            switch (mValClass)
            {
                case MULTI_VAL_CLASS.EMPTY:
                    {
                        if (UnitMan.IsNumStr(value))
                        {
                            nMultiValClass = MULTI_VAL_CLASS.NO_MULTI;
                            setDisplayValue(value, 0);
                        }
                        else
                        {
                            DetectMultival(value);
                        }

                        return;
                    }

                case MULTI_VAL_CLASS.NO_MULTI:
                    {
                        setDisplayValue(value, 0);
                        return;
                    }

                case MULTI_VAL_CLASS.INTERVAL:
                    {
                        try
                        {
                            // SmapInterval splits the text into lower and upper parts, parsed as
                            // elements 0 and 1; the length-2 arrays were allocated when the shape
                            // was set to INTERVAL.
                            var v = new SmapInterval(value);
                            setDisplayValue(v.strLower.Trim(), 0);
                            setDisplayValue(v.strUpper.Trim(), 1);
                        }
                        catch (Exception ex)
                        {
                            // Any failure, from splitting or from parsing either bound, is
                            // rethrown during detection so DetectMultival can try the vector form
                            // next.
                            if (bDetectingMultiVal)
                                throw ex;
                            // Outside detection the whole text is taken as one value and copied to
                            // element 1, giving an interval whose lower and upper bounds are the
                            // same value.
                            setDisplayValue(value, 0);
                            setVal(strVal(), 1);
                            setVal(numVal(), 1);
                            setValFormat(nValFormat(), 1);
                        }

                        break;
                    }

                case MULTI_VAL_CLASS.VECTOR:
                    {
                        // Bracket characters defined by Interval are trimmed from both ends; text
                        // that loses none is not a vector. The rest is split at Interval's
                        // delimiter characters, and each piece is trimmed and parsed as one
                        // element.
                        string V = value.Trim(Interval.strBrackets);
                        if (V == value)
                            throw new ArgumentException("vector needs brackets");
                        var vv = V.Split(Interval.strDelims);
                        // Sets the vector length before any element is written, so indices 1 to
                        // n-1 exist for the per-element parse below.
                        nValSum = vv.Length;
                        for (int i = 0, loopTo = nValSum - 1; i <= loopTo; i++)
                            setDisplayValue(vv[i].Trim(), i);
                        return;
                    }

                default:
                    {
                        throw new NotSupportedException("mval=" + m_nMultiValClass.ToString());
                    }
            }
        }

        private void DetectMultival(string Value)
        {
            // Class, unit and format are saved first because a failed attempt may already have
            // changed them through UnitMan's by-reference guessing or the mismatch retries.
            UNIT_CLASS uc = nUnitClass; UNIT u = nUnit; VAL_FORMAT vf = nValFormat();
            // This flag makes the interval branch rethrow instead of silently accepting a single
            // value, so the vector form still gets its turn. The flag is cleared before the
            // final single-value parse.
            bDetectingMultiVal = true;
            try
            {
                nMultiValClass = MULTI_VAL_CLASS.INTERVAL;
                setDisplayValue(Value);
            }
            catch (Exception)
            {
                // Restores the saved state so the vector attempt starts from the same class, unit
                // and format as the interval attempt.
                nUnitClass = uc; nUnit = u; setValFormat(vf);
                try
                {
                    nMultiValClass = MULTI_VAL_CLASS.VECTOR;
                    setDisplayValue(Value);
                }
                catch (Exception)
                {
                    nUnitClass = uc; nUnit = u; setValFormat(vf);
                    bDetectingMultiVal = false;
                    // NO_MULTI drops the element arrays, and this last parse has no catch, so its
                    // exception reaches the caller with the flag already cleared.
                    nMultiValClass = MULTI_VAL_CLASS.NO_MULTI;
                    setDisplayValue(Value);
                }
            }
            bDetectingMultiVal = false;
        }


        [Category("Value")]
        public double nDisplayValue
        {
            // Converts only element 0, using the item's class and unit.
            get { return UnitMan.ValueToUnit(numVal(), m_nUnitClass, m_nUnit, true); }
        }

        [Category("Unit")]
        public virtual string strDisplayValueWithUnit
        {
            get
            {
                // The unit is appended only when there is unit text and element 0 is not NUMSTR,
                // whose stored text is shown without a unit.
                if (strUnit.Length > 0 & !(nValFormat() == VAL_FORMAT.NUMSTR))
                    return strDisplayValue() + " " + strUnit;
                return strDisplayValue();
            }
        }

        /// <summary>
        /// Parses the display value with unit.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="DefaultUnitClass">The default unit class.</param>
        /// <param name="DefaultUnit">The default unit.</param>
        public virtual void setDisplayValueWithUnit(string value, UNIT_CLASS DefaultUnitClass = UNIT_CLASS.EMPTY, UNIT DefaultUnit = UNIT.DEFAULT_UNIT)
        {
            {
                // The text after the last space is taken as the unit and the rest as the value, so
                // the value may contain spaces but the unit may not: "1.5 m" gives value "1.5" and
                // unit "m", while "5 " gives an empty unit, which clears class and unit. Text with
                // no space uses the defaults instead.
                int iPos = value.LastIndexOf(' ');
                // Отделяем единицу измерения, содержащую пробелы
                if (iPos < 0)
                {
                    {
                        // The class is set before the unit because the class setter may reset the
                        // unit, and DefaultUnit then overrides that reset. With the defaults the
                        // class is EMPTY, so setDisplayValue guesses class and unit from the text.
                        nUnitClass = DefaultUnitClass;
                        nUnit = DefaultUnit;
                        setDisplayValue(value);
                        return;
                    }
                }

                string V = value.Substring(0, iPos);
                string u = value.Substring(iPos + 1);
                {
                    // The unit is set before the value so the value is parsed against it rather
                    // than guessed.
                    strUnit = u;
                    setDisplayValue(V);
                }
            }
        }

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>A <see cref="System.String" /> that represents this instance.</returns>
        public override string ToString()
        {
            // Shows the value without its unit; strDisplayValueWithUnit adds it.
            return strDisplayValue();
        }

        [Category("Value")]
        public virtual double numValSI
        {
            get
            {
                // Uses element 0 only. For inch lengths and psi pressures the UnitMan conversion
                // is scaled by the correction factor; all other units use UnitMan alone.
                if (m_nUnitClass == UNIT_CLASS.LENGTH & m_nUnit == UNIT.INCH_UNIT)
                {
                    return UnitMan.ValueToSI(m_numVal, m_nUnitClass) * inchComp;
                }

                if (m_nUnitClass == UNIT_CLASS.PRESSURE & m_nUnit == UNIT.PSI_UNIT)
                {
                    return UnitMan.ValueToSI(m_numVal, m_nUnitClass) * psiComp;
                }

                return UnitMan.ValueToSI(m_numVal, m_nUnitClass);
            }

            set
            {
                // Mirrors the getter: the same correction factor divides the UnitMan result
                // instead of multiplying it.
                if (m_nUnitClass == UNIT_CLASS.LENGTH & m_nUnit == UNIT.INCH_UNIT)
                {
                    m_numVal = UnitMan.ValueFromSI(value, m_nUnitClass) / inchComp;
                }
                else if (m_nUnitClass == UNIT_CLASS.PRESSURE & m_nUnit == UNIT.PSI_UNIT)
                {
                    m_numVal = UnitMan.ValueFromSI(value, m_nUnitClass) / psiComp;
                }

                else
                {
                    m_numVal = UnitMan.ValueFromSI(value, m_nUnitClass);
                }
            }
        }

        [Category("Value")]
        public virtual MULTI_VAL_CLASS nMultiValClass
        {
            get
            {
                // A string-typed property reports NO_MULTI whatever shape is stored, so every
                // caller reading the shape through this getter treats it as a single value.
                if (nType == VAR_TYPE.STR)  // Строковое значение не может быть векторным/интервальным
                    return MULTI_VAL_CLASS.NO_MULTI;
                else
                    return m_nMultiValClass;
            }

            set
            {
                // NO_MULTI drops the element arrays; INTERVAL resizes them to length 2, keeping
                // any existing first two entries; EMPTY and VECTOR leave them as they are, a
                // vector being sized later through nValSum. The field itself is updated after the
                // arrays.
                var cVal = value;
                switch (cVal)
                {
                    case MULTI_VAL_CLASS.NO_MULTI:
                        {
                            // Уничтожаем массивы
                            m_multiNumVal = null;
                            m_multiStrVal = null;
                            m_multiValFormat = null;
                            break;
                        }

                    case MULTI_VAL_CLASS.INTERVAL:
                        {
                            // Создаём 2-х элементные массивы
                            Array.Resize(ref m_multiNumVal, 2);
                            Array.Resize(ref m_multiStrVal, 2);
                            Array.Resize(ref m_multiValFormat, 2);
                            break;
                        }

                    case MULTI_VAL_CLASS.EMPTY:
                        {
                            break;
                        }

                    case MULTI_VAL_CLASS.VECTOR:
                        {
                            break;
                        }

                    default:
                        {
                            throw new NotSupportedException("mval=" + m_nMultiValClass.ToString());
                        }
                }

                m_nMultiValClass = value;
            }
        }

        [Category("Value")]
        public virtual double numVal(int iVal = 0)
        {
            // Index 0 reads the scalar; higher indices read the array and give NaN when no arrays
            // exist, while an index past the array end throws IndexOutOfRangeException.
            if (iVal == 0)
            {
                return m_numVal;
            }
            else
            {
                if (m_multiNumVal != null)
                {
                    return m_multiNumVal[iVal];
                }
                else
                {
                    return double.NaN;
                }
            }
        }

        /// <summary>
        /// For iVal above 0 the arrays must exist, otherwise the write throws
        /// NullReferenceException; strVal, the text setter, nValFormat and setValFormat follow the
        /// same index layout.
        /// </summary>
        public virtual void setVal(double value, int iVal = 0)
        {
            if (iVal == 0)
            {
                m_numVal = value;
            }
            else
            {
                m_multiNumVal[iVal] = value;
            }
        }

        [Category("Value")]
        public virtual string strVal(int iVal = 0)
        {
            // Without arrays a higher index gives null, not an empty string.
            if (iVal == 0)
            {
                return m_strVal;
            }
            else
            {
                if (m_multiStrVal != null)
                {
                    return m_multiStrVal[iVal];
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Same precondition as the numeric setter for indices above 0.
        /// </summary>
        public virtual void setVal(string value, int iVal = 0)
        {
            if (iVal == 0)
            {
                m_strVal = value;
            }
            else
            {
                m_multiStrVal[iVal] = value;
            }
        }

        [Category("Value")]
        public virtual VAL_FORMAT nValFormat(int iVal = 0)
        {
            // Without arrays a higher index gives VAL_FORMAT.EMPTY.
            if (iVal == 0)
            {
                return m_nValFormat;
            }
            else
            {
                if (m_multiValFormat != null)
                {
                    return m_multiValFormat[iVal];
                }
                else
                {
                    return VAL_FORMAT.EMPTY;
                }
            }
        }

        /// <summary>
        /// Same precondition as setVal for indices above 0.
        /// </summary>
        public virtual void setValFormat(VAL_FORMAT value, int iVal = 0)
        {
            if (iVal == 0)
            {
                m_nValFormat = value;
            }
            else
            {
                m_multiValFormat[iVal] = value;
            }
        }

        [Category("Value")]
        public virtual int nValSum
        {
            get
            {
                // A vector counts its array length, which includes element 0 held in the scalar
                // fields: three elements means arrays of length 3. An EMPTY shape throws.
                switch (nMultiValClass)
                {
                    case MULTI_VAL_CLASS.NO_MULTI:
                        {
                            return 1;
                        }

                    case MULTI_VAL_CLASS.INTERVAL:
                        {
                            return 2;
                        }

                    case MULTI_VAL_CLASS.VECTOR:
                        {
                            return m_multiNumVal.Length;
                        }

                    default:
                        {
                            throw new NotSupportedException("mval=" + m_nMultiValClass.ToString());
                        }
                }
            }

            set
            {
                // Counts below 1 are rejected; only a vector resizes its arrays, single values and
                // intervals keep their fixed counts and ignore the value, and EMPTY throws.
                if (value < 1)
                    throw new ArgumentException("val<1");
                switch (nMultiValClass)
                {
                    case MULTI_VAL_CLASS.VECTOR:
                        {
                            // Array.Resize keeps existing entries up to the new length, so growing
                            // a vector preserves earlier elements and shrinking drops the last
                            // ones.
                            Array.Resize(ref m_multiNumVal, value);
                            Array.Resize(ref m_multiStrVal, value);
                            Array.Resize(ref m_multiValFormat, value);
                            break;
                        }

                    case MULTI_VAL_CLASS.NO_MULTI:
                        {
                            break;
                        }

                    case MULTI_VAL_CLASS.INTERVAL:
                        {
                            break;
                        }

                    default:
                        {
                            throw new NotSupportedException("mval=" + m_nMultiValClass.ToString());
                        }
                }
            }
        }

        [Category("Value")]
        public virtual Interval GetInterval
        {
            get
            {
                // Null for anything but an interval, string-typed properties included; the lower
                // bound is element 0 and the upper bound array slot 1.
                if (nMultiValClass != MULTI_VAL_CLASS.INTERVAL)
                    return null;
                return new Interval(m_numVal, m_multiNumVal[1]);
            }

            set
            {
                // Forces the interval shape, which allocates the arrays, then writes both bounds
                // as numbers; texts and formats are left as they were. A string-typed property
                // still reads back null from the getter.
                nMultiValClass = MULTI_VAL_CLASS.INTERVAL;
                m_numVal = value.LBound;
                m_multiNumVal[1] = value.UBound;
            }
        }

        [Category("Value")]
        public virtual SmapInterval GetSmapInterval
        {
            get
            {
                // Pairs each bound's number with its formatted display text.
                if (nMultiValClass != MULTI_VAL_CLASS.INTERVAL)
                    return null;
                return new SmapInterval(numVal(0), strDisplayValue(0), numVal(1), strDisplayValue(1));
            }

            set
            {
                // Like GetInterval's setter, but also stores the bound texts exactly as given,
                // without parsing them or changing the formats.
                nMultiValClass = MULTI_VAL_CLASS.INTERVAL;
                m_numVal = value.LBound;
                m_multiNumVal[1] = value.UBound;
                m_strVal = value.strLower;
                m_multiStrVal[1] = value.strUpper;
            }
        }

        // Старые процедуры

        protected string StringValue
        {
            // These older accessors all work on element 0 only.
            get { return strVal(); }

            set { setVal(value); }
        }

        protected double DoubleValue
        {
            get { return numVal(); }

            set { setVal(value); }
        }

        protected bool BoolValue
        {
            get
            {
                // Any non-zero number reads as true, NaN included, since NaN never equals 0;
                // writing stores exactly 1 or 0.
                if (numVal() == 0d)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }

            set
            {
                if (value == false)
                {
                    setVal(0d);
                }
                else
                {
                    setVal(1d);
                }
            }
        }

        protected DateTime DateValue
        {
            // The number is read and written as an OLE Automation date, the form DateTime.ToOADate
            // produces.
            get { return DateTime.FromOADate(numVal()); }

            set { setVal(value.ToOADate()); }
        }

        protected string STR(int iVal = 0)
        {
            return strVal(iVal);
        }

        protected void setSTR(string value, int iVal = 0)
        {
            setVal(value, iVal);
        }

        protected double DBL(int iVal = 0)
        {
            return numVal(iVal);
        }

        protected void setDBL(double value, int iVal = 0)
        {
            setVal(value, iVal);
        }

        protected bool BOOL(int iVal = 0)
        {
            // Same rule as BoolValue for any element: non-zero, NaN included, is true.
            if (numVal(iVal) == 0d)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        protected void setBOOL(bool value, int iVal = 0)
        {
            if (value == false)
            {
                setVal(0d, iVal);
            }
            else
            {
                setVal(1d, iVal);
            }
        }

        protected DateTime DAT(int iVal = 0)
        {
            // Same OLE Automation date conversion as DateValue, for any element.
            return DateTime.FromOADate(numVal(iVal));
        }

        protected void setDAT(DateTime value, int iVal = 0)
        {
            setVal(value.ToOADate(), iVal);
        }

        [Category("Value")]
        public virtual object objValue(int iVal = 0)
        {
            // Picks the accessor by the type derived from the unit class: number for DBL, text for
            // STR, non-zero test for BOOL, OLE date for DAT, and null for any other type.
            switch (nType)
            {
                case VAR_TYPE.DBL:
                    {
                        return DBL(iVal);
                    }

                case VAR_TYPE.STR:
                    {
                        return STR(iVal);
                    }

                case VAR_TYPE.BOOL:
                    {
                        return BOOL(iVal);
                    }

                case VAR_TYPE.DAT:
                    {
                        return DAT(iVal);
                    }

                default:
                    {
                        return null;
                    }
            }
        }

        public virtual void setValue(object value, int iVal = 0)
        {
            // Converts the value with Convert to the type derived from the unit class before
            // storing it, so a value Convert cannot handle, such as non-numeric text for DBL,
            // throws from Convert.
            switch (nType)
            {
                case VAR_TYPE.DBL:
                    {
                        setDBL(Convert.ToDouble(value), iVal);
                        break;
                    }

                case VAR_TYPE.STR:
                    {
                        setSTR(Convert.ToString(value), iVal);
                        break;
                    }

                case VAR_TYPE.BOOL:
                    {
                        setBOOL(Convert.ToBoolean(value), iVal);
                        break;
                    }

                case VAR_TYPE.DAT:
                    {
                        setDAT(Convert.ToDateTime(value), iVal);
                        break;
                    }

                default:
                    {
                        // Any type without a branch, such as EMPTY, which nType returns when
                        // UnitMan throws, is rejected with a NullReferenceException.
                        throw new NullReferenceException();
                    }
            }
        }

        public void Clear()
        {
            // Resets only element 0 to number 0, empty text and COMMON format; unit, shape and the
            // element arrays keep their contents.
            setVal(0d);
            setVal("");
            setValFormat(VAL_FORMAT.COMMON);
        }
        // Переменная
        [Category("Definition")]
        public virtual string strVariable
        {
            get { return m_strVariable; }

            set
            {
                // Text that double.TryParse accepts in the current culture, such as "12" or "1e3",
                // cannot be a variable name; the empty string is accepted and makes the property
                // constant again.
                if (IsNumeric(value))
                    throw new InvalidVariableException("val='" + value + "'");
                m_strVariable = value;
            }
        }

        [Category("Definition")]
        public bool bIsConst
        {
            get
            {
                // The property is constant exactly when the variable name is empty.
                if (strVariable.Length < 1)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        [Category("Value")]
        public virtual bool bIsDefault
        {
            get { return m_bIsDefault; }

            set { m_bIsDefault = value; }
        }

        // Конструктор
        /// <summary>
        /// Initializes a new instance of the <see cref="PropItem" /> class.
        /// </summary>
        public PropItem()
        {
            // Only the identity is set here; the other fields keep their declared defaults, such
            // as empty strings and the EMPTY shape.
            m_iProp = 0;
            m_iPart = 0;
            m_nLangID = Language.LANG_NOTHING;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PropItem" /> class.
        /// </summary>
        /// <param name="iProp">The i prop.</param>
        /// <param name="iPart">The i part.</param>
        /// <param name="nLangID">The n lang ID.</param>
        public PropItem(int iProp, int iPart = 0, Language nLangID = Language.LANG_NOTHING)
        {
            // Same as the default constructor, but with the given identity.
            m_iProp = iProp;
            m_iPart = iPart;
            m_nLangID = nLangID;
        }

        /// <summary>
        /// Returns an Independent copy of this PropItem
        /// </summary>
        /// <returns>PropItem.</returns>
        public PropItem Clone()
        {
            // The element arrays are copied, so the clone and the source do not share interval
            // or vector data.
            var result = new PropItem(m_iProp, m_iPart, m_nLangID);
            {
                // The detection flag is not copied, so the clone starts with it cleared.
                result.m_bIsDefault = m_bIsDefault;
                result.m_guidProp = m_guidProp;
                result.m_multiNumVal = m_multiNumVal == null ? null : (double[])m_multiNumVal.Clone();
                result.m_multiStrVal = m_multiStrVal == null ? null : (string[])m_multiStrVal.Clone();
                result.m_multiValFormat = m_multiValFormat == null ? null : (VAL_FORMAT[])m_multiValFormat.Clone();
                result.m_nMultiValClass = m_nMultiValClass;
                result.m_numVal = m_numVal;
                result.m_nUnit = m_nUnit;
                result.m_nUnitClass = m_nUnitClass;
                result.m_nValFormat = m_nValFormat;
                result.m_strCustomUnit = strCustomUnit;
                result.m_strName = m_strName;
                result.m_strVal = m_strVal;
                result.m_strVariable = m_strVariable;
                result.m_nFlags = m_nFlags;
                result.m_strLabel = m_strLabel;
            }

            return result;
        }

        protected bool IsNumeric(string val)
        {
            // Uses the current culture's number format, so whether a text counts as numeric
            // depends on that culture.
            double D;
            return double.TryParse(val, out D);
        }

        internal void Log(Exception ex, TraceEventType evType = TraceEventType.Error)
        {
            // Hands the event type, the exception, the text "Exceptions", the exception's type
            // name and its message to the LangTrace singleton; the event type defaults to Error.
            Singleton<LangTrace>.Instance.TraceEvent(evType, ex, "Exceptions", ex.GetType().Name, ex.Message);
        }

        // Расширенный доступ для кода сохранения в древовидном представлении
        public bool Check()
        {
            // Runs every test instead of stopping at the first failure, logging each problem and
            // returning false if any test failed.
            bool Result = true;
            {
                // Игнорятся:
                // .m_numVal - не проверяется, т.к. это double
                // .m_iProp - не проверяется, т.к. это Integer
                // .m_iPart - не проверяется, т.к. это Integer
                var a1 = nMultiValClass;
                var a2 = nUnitClass;
                var a3 = nUnit;
                var a4 = nValFormat();
                // A custom unit needs text that is neither empty nor a number.
                if (nUnitClass == UNIT_CLASS.CUSTOM &
                    (strCustomUnit.Length < 1 || IsNumeric(strCustomUnit)))
                {
                    Log(new InvalidCustomUnitException(strCustomUnit), TraceEventType.Error);
                    Result = false;
                }

                if (strName.Length < 1)
                {
                    Log(new EmptyCharNameException(iProp, nLangID));
                    Result = false;
                }

                if (bIsConst)
                {
                    // A constant of the TEXT unit class needs non-empty stored text; other
                    // constants are not checked for a value.
                    if (nUnitClass == UNIT_CLASS.TEXT & m_strVal.Length < 1)
                    {
                        Log(new EmptyCharValueException(strName, iProp));
                        Result = false;
                    }
                }
                else
                {
                    // Tests the variable name again because m_strVariable can be set without the
                    // setter's check.
                    if (IsNumeric(m_strVariable))
                    {
                        Log(new InvalidVariableException(strVariable));
                        Result = false;
                    }
                }
            }

            return Result;
        }

        /// <summary>
        /// Порядок печати свойств во внутреннюю таблицу
        /// </summary>
        public short Order
        {
            get
            {
                // Derived from iProp; Convert.ToInt16 throws OverflowException outside -32768 to
                // 32767, for example for iProp 40000. Assigned values are ignored.
                return Convert.ToInt16(iProp);
            }

            set
            {
            }
        }
    }

    public class InvalidCustomUnitException : MultiLangException
    {
        /// <summary>
        /// Carries the rejected custom unit text as its detail.
        /// </summary>
        public InvalidCustomUnitException(string det) : base(det)
        {
        }
    }

    public class InvalidVariableException : MultiLangException
    {
        /// <summary>
        /// Carries the rejected variable text; the strVariable setter prefixes it with "val='".
        /// </summary>
        public InvalidVariableException(string det) : base(det)
        {
        }
    }
    public class EmptyCharNameException : FilterLangException
    {
        /// <summary>
        /// Passes the property number as text, together with the language, to FilterLangException.
        /// </summary>
        public EmptyCharNameException(int id, Language lang) : base(id.ToString(), lang)
        {
        }
    }

    public class EmptyCharValueException : MultiLangException
    {
        /// <summary>
        /// The detail joins name and property number, for example "Width[7]".
        /// </summary>
        public EmptyCharValueException(string name, int id) : base(name + "[" + id + "]")
        {
        }
    }
}

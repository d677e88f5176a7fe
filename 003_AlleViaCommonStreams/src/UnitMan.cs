// Class for managing different measurement units in Variables structure

using System;
using System.Runtime.InteropServices;
using System.Globalization;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Data;

namespace AlleVia.Common.Streams
{
    /// <summary>
    /// Static helpers that convert values between the units in the embedded unit dataset and a
    /// default unit per class, parse and format numbers in plain, gauge ("No.") and fraction
    /// notation, and translate unit and class names through the LRS singleton. Several methods set
    /// a RowFilter on a shared DefaultView and then read it, so each one sets its own filter before
    /// reading.
    /// </summary>
    public class UnitMan
    {
        /// <summary>
        /// Lazily loaded cache of the unit tables that every method shares. The ds property or the
        /// constructor fills it on first use, and ReadXML replaces it.
        /// </summary>
        private static Datasets.UnitManDataSet m_ds;

        /// <summary>
        /// Prefix of the LRS keys for unit class names; translated texts come back with it and are
        /// cut off with Substring(UC.Length).
        /// </summary>
        public const string UC = "uc";
        /// <summary>
        /// Number of significant digits that SmartRound and ValueToFraction keep.
        /// </summary>
        private const int ROUND_DIGITS = 6;
        /// <summary>
        /// Prefix that gauge text must start with: ValueFromNo rejects text without it and
        /// ValueToNo puts it in front of its result.
        /// </summary>
        private const string NO_STR = "No.";
        /// <summary>
        /// Together with NO_ZERO this defines the linear gauge rule in ValueFromNo: value = NO_ZERO
        /// + n * NO_STEP.
        /// </summary>
        private const double NO_STEP = 0.013;
        private const double NO_ZERO = 0.06;
        /// <summary>
        /// Characters that ExtractNumeric and ExtractX keep as part of a number: digits, both
        /// decimal separators, the fraction slash, plus and space.
        /// </summary>
        private const string strAllowedChars = "0123456789/.,+ ";
        /// <summary>
        /// In ExtractNumeric the first of these characters ends the number; '#' only counts as one
        /// when it is not the first character, where it marks a gauge instead.
        /// </summary>
        private const string strDelimiters = "xX-_|;:()[]#{}\\";
        /// <summary>
        /// Prefix of the LRS keys for data type names, cut off the same way as UC.
        /// </summary>
        private const string DT = "dt";


        /// <summary>
        /// All table access goes through this property, so the first call from any method loads the
        /// dataset.
        /// </summary>
        public static Datasets.UnitManDataSet ds
        {
            get
            {
                if (m_ds == null)
                {
                    ReadXML();
                }
                return m_ds;
            }
        }// Get



        public static void ReadXML()
        {
            m_ds = new Datasets.UnitManDataSet();
            // Reads the embedded resource into the typed dataset with InferSchema; calling it
            // again discards the earlier instance together with any DefaultView filters on it.
            m_ds.ReadXml(new System.IO.MemoryStream(Properties.Resources.UnitManData), System.Data.XmlReadMode.InferSchema);
        }


       
        public static void WriteXML()
        {
            // Always throws NotSupportedException; the tables are only ever loaded from the
            // embedded resource.
            throw new NotSupportedException();
        }

        public UnitMan()
        {
            // Loads the shared dataset eagerly; instances hold no state of their own.
            if (m_ds == null)
            {
                ReadXML();
            }
        }

       


        // Calculates the decimal count in a number
        public static int DecimalCount(double dbl)
        {
            // For values of at least 1 this counts the digits before the decimal point; for values
            // below 1 it returns minus the number of zeros right after the point. The sign is
            // ignored. Examples: 123.4 divides down to 0.1234 in three steps and gives 3; 0.005
            // multiplies up to 0.5 in two steps and gives -2; 0.5 gives 0.
            int intOut=0; dbl = Math.Abs(dbl);
            
            if (dbl >= 1) //Bigger than 1
            { while (dbl >= 1) { dbl /= 10; intOut++; } }
            else // Smaller than 1
            {
                // Zero would never reach 0.1 by multiplying, so it returns 1 at once instead of
                // looping.
                if (dbl * 10 == 0) return 1;
                while (dbl < 0.1)
                {
                    dbl *= 10; intOut--;
                }
            }
            return intOut;
        }

        /// <summary>
        /// Rounds to significant digits rather than to decimals. With digits 6, 123.456789 has
        /// DecimalCount 3, is rounded to 3 decimals and gives 123.457. The value 0.00123456789 has
        /// DecimalCount -2, is rounded to 8 decimals and gives 0.00123457.
        /// </summary>
        public static double SmartRound(double value, int digits = ROUND_DIGITS)
        {
            int dc = DecimalCount(value);
            dc = digits - dc;
            // Math.Round accepts only 0 to 15 decimals, so the count is clamped: large values such
            // as 1234567.8 keep no decimals and tiny values keep at most 15.
            if (dc < 0) dc = 0;
            if (dc > 15) dc = 15;
            return Math.Round(value, dc);
        }

        // Converts double value from one unit to another
        public static double ValueToUnit(double Value, UNIT_CLASS nUnitClass, UNIT nTargetUnit, bool bRoundResult = false)
        {
            // Multiplies by the ratio stored for the target unit, so the input is taken to be in
            // the class's default unit; a ratio of 1000 turns 2.5 into 2500. ValueFromUnit divides
            // by the same ratio, which makes the two methods inverses.
            double dblRatio = 0;
            try
            {
                // If the unit row is missing, the typed Find returns null and reading dblRatio
                // throws. That error and any other lookup error become an UnknownUnitException
                // naming the unit and the class.
                dblRatio = ds.Units.FindByiUnitClassiUnit((int)nUnitClass, (short)nTargetUnit).dblRatio;
            }
            catch (Exception)
            {
                throw new UnknownUnitException("u=" + nTargetUnit.ToString() + " uc=" + nUnitClass.ToString());
            }


            Value = Value * dblRatio;
            // Rounding, when asked for, keeps ROUND_DIGITS significant digits through SmartRound.
            if (bRoundResult) return SmartRound(Value, ROUND_DIGITS); else return Value;
        }


        public static object ValueToUnit(object Value, UNIT_CLASS nUnitClass, UNIT nTargetUnit)
        {
            VAR_TYPE vt;
            try
            {
                // The class's data type in UnitClasses decides the conversion. Only DBL classes
                // apply the ratio, with rounding; string, date and boolean classes are only
                // converted to their .NET type, whatever the target unit.
                vt = UnitClassVarType(nUnitClass);
                switch (vt)
                {
                    case VAR_TYPE.DBL:
                        return ValueToUnit(Convert.ToDouble(Value), nUnitClass, nTargetUnit, true);
                    case VAR_TYPE.STR:
                        return Convert.ToString(Value);
                    case VAR_TYPE.DAT:
                        return Convert.ToDateTime(Value);
                    case VAR_TYPE.BOOL:
                        return Convert.ToBoolean(Value);
                    default:
                        // EMPTY and any other data type end here. UnitClassVarType returns EMPTY
                        // for UNIT_CLASS.EMPTY, so that class is always rejected.
                        throw new NotSupportedException("? dt=" + UnitClassVarType(nUnitClass) + " uc="
                                      + nUnitClass.ToString());
                }
            }
            catch (FormatException e)
            {
                // Only a FormatException from Convert is wrapped; other conversion errors, such as
                // InvalidCastException or OverflowException, propagate unchanged.
                throw new UnitConversionException("val=" + Value.ToString() + " dt=" + UnitClassVarType(nUnitClass).ToString()
                                                 + "; " + e.Message);
            }
        }




        public static string ValueToString(object Value, UNIT_CLASS nUnitClass, UNIT nTargetUnit, VAL_FORMAT nTargetFormat)
        {
            object objNewValue;

            try
            {
                // Converts into the target unit first, so the formatting below works on the
                // already scaled number; ValueToUnit throws for classes whose data type is not one
                // of its four handled types.
                objNewValue = ValueToUnit(Value, nUnitClass, nTargetUnit);

                switch (UnitClassVarType(nUnitClass))
                {
                    case VAR_TYPE.STR:
                        return Convert.ToString(objNewValue);
                    case VAR_TYPE.BOOL:
                        try //try to translate
                        {
                            // The text "True" or "False" is both the LRS key and its fallback, so
                            // an untranslated value comes back as the .NET text; any lookup error
                            // also falls back to that text.
                            return Singleton<LRS>.Instance[Convert.ToBoolean(Value).ToString(),
                                                   Convert.ToBoolean(Value).ToString()];
                        }
                        catch
                        {
                            return Convert.ToBoolean(Value).ToString();
                        }
                    case VAR_TYPE.DAT:
                        // Uses the current culture's short date pattern, so the output depends on
                        // the machine's culture settings.
                        return Convert.ToDateTime(Value).ToShortDateString();
                    case VAR_TYPE.DBL:
                        switch (nTargetFormat)
                        {
                            case VAL_FORMAT.EMPTY:
                            // The zero value of VAL_FORMAT is formatted like COMMON, so a format
                            // left at its default still prints a rounded number.
                            case default(VAL_FORMAT):
                            case VAL_FORMAT.COMMON:
                                // COMMON rounds to six decimals, not six significant digits, and
                                // prints with the current culture; 2.3456789 becomes "2.345679".
                                return (Math.Round(Convert.ToDouble(objNewValue), 6)).ToString();
                            case VAL_FORMAT.NO:
                                // ValueToNo throws InvalidNoException for values below the gauge
                                // range, so a small length cannot be shown in gauge format.
                                return ValueToNo(Convert.ToDouble(objNewValue));
                            case VAL_FORMAT.FRACTION:
                                return ValueToFraction(Convert.ToDouble(objNewValue));
                            case VAL_FORMAT.NUMSTR:
                                // NUMSTR prints the converted value as it is, with only the
                                // significant-digit rounding that ValueToUnit already applied.
                                return Convert.ToString(objNewValue);
                            default:
                                throw new NotSupportedException("vf=" + nTargetFormat + " u=" + nTargetUnit
                                    + " uc=" + nUnitClass.ToString());
                        }
                    default:
                        //Empty
                        return "";
                }
            }
            catch (FormatException e)
            {
                // The message carries the original input, not the converted value.
                throw new UnitConversionException("val=" + Value.ToString() + "; " + e.Message);
            }
        }


        /// <summary>
        /// Converts from the class's default unit to an SI unit through the stored ratios; classes
        /// not listed are taken to be SI already and pass through unchanged.
        /// </summary>
        public static double ValueToSI(double Value, UNIT_CLASS nUnitClass)
        {
            switch (nUnitClass)
            {
                case UNIT_CLASS.ANGLE:
                    return (ValueToUnit(Value, UNIT_CLASS.ANGLE, UNIT.RAD_UNIT, false));

                case UNIT_CLASS.TIME:
                    return (ValueToUnit(Value, UNIT_CLASS.TIME, UNIT.SEC_UNIT, false)); // seconds

                case UNIT_CLASS.MASS:
                    return (ValueToUnit(Value, UNIT_CLASS.MASS, UNIT.KG_UNIT, false)); // kg

                case UNIT_CLASS.DENSITY:
                    return (ValueToUnit(Value, UNIT_CLASS.DENSITY, UNIT.KGM3_UNIT, false)); // kg/m3

                case UNIT_CLASS.TEMPERATURE:
                    // Temperature does not use a ratio: the default unit is shifted by 273.15, so
                    // 20 becomes 293.15, and ValueFromSI subtracts the same offset.
                    return (Value + 273.15); // K

                default:
                    return Value;
            }


        }



        // Converts double value from any unit to some default
        public static double ValueFromUnit(double Value, UNIT_CLASS nUnitClass, UNIT nSourceUnit)
        {
            // Inverse of ValueToUnit: divides by the ratio of the source unit to get the value in
            // the class default unit, so a ratio of 1000 turns 2500 back into 2.5. A stored ratio
            // of zero gives infinity or NaN, because double division does not throw.
            double dblRatio = 0;
            try
            {
                dblRatio = ds.Units.FindByiUnitClassiUnit((int)nUnitClass, (short)nSourceUnit).dblRatio;
            }
            catch (Exception)
            {
                throw new UnknownUnitException("u=" + nSourceUnit.ToString() + " uc=" + nUnitClass.ToString());
            }


            Value = Value / dblRatio;
            return Value;
        }

        public static object ValueFromUnit(object Value, UNIT_CLASS nUnitClass, UNIT nSourceUnit)
        {
            // The data type is read before the try block, so an unknown class raises
            // UnknownUnitClassException directly rather than a conversion error.
            VAR_TYPE vt = UnitClassVarType(nUnitClass);
            try
            {
                switch (vt)
                {
                    case VAR_TYPE.DBL:
                        // Only DBL classes are scaled; the other types are converted to their .NET
                        // type and otherwise left as they are.
                        return ValueFromUnit(Convert.ToDouble(Value), nUnitClass, nSourceUnit);
                    case VAR_TYPE.STR:
                        return Convert.ToString(Value);
                    case VAR_TYPE.DAT:
                        return Convert.ToDateTime(Value);
                    case VAR_TYPE.BOOL:
                        return Convert.ToBoolean(Value);
                    default:
                        throw new NotSupportedException("dt=" + vt + " for uc=" + nUnitClass);
                }
            }
            catch (FormatException e)
            {
                throw new UnitConversionException("val=" + Value.ToString() + " dt=" + vt.ToString() + "; " + e.Message);
            }
        }

        private static double ParseDouble(string Value)
        {
            // Commas become points and the invariant culture is used, so "1,5" and "1.5" both give
            // 1.5. Thousands separators are not allowed, so "1,000" gives 1. Exponents are
            // rejected and a trailing sign is accepted, so "5-" gives -5.
            return Double.Parse(Value.Replace(',', '.'), NumberStyles.AllowLeadingWhite | NumberStyles.AllowTrailingWhite | NumberStyles.AllowLeadingSign | NumberStyles.AllowTrailingSign | NumberStyles.AllowDecimalPoint, NumberFormatInfo.InvariantInfo);
        }

        // Quotes a value for use inside a DataView row filter literal
        private static string FilterValue(string value)
        {
            // Doubles each single quote so the value can sit inside '...' in a RowFilter
            // expression; a'b becomes a''b, and null passes through.
            return value == null ? null : value.Replace("'", "''");
        }

        public static System.Object ValueFromString(string Value, ref UNIT_CLASS nDetectedUnitClass, ref UNIT nDetectedUnit, ref VAL_FORMAT nDetectedFormat)
        {
            // Detects the class, unit and format of free text and returns the value in the class
            // default unit. The attempts run in a fixed order: boolean words, gauge notation,
            // fraction, plain number, NumStr table markers, then x-separated numbers; anything
            // else is text. The ref class and unit are only filled where the caller passed EMPTY,
            // so preset values decide the unit used for conversion. Every branch writes the
            // format.
            System.Object objNewValue = null;
            UNIT_CLASS nUnitClass = UNIT_CLASS.EMPTY;
            UNIT nUnit = UNIT.EMPTY_UNIT;

            // Matches the translated "True" of the current language, or "T", in any case; booleans
            // are carried as the numbers 1 and 0 in class BOOL.
            if (Value.ToUpper() == Singleton<LRS>.Instance["True", "True"].ToUpper() || Value.ToUpper() == "T")
            {
                objNewValue = (double)1;
                nUnitClass = UNIT_CLASS.BOOL;
                nUnit = UNIT.DEFAULT_UNIT;
                nDetectedFormat = VAL_FORMAT.COMMON;
            }
            else
                if (Value.ToUpper() == Singleton<LRS>.Instance["False", "False"].ToUpper() || Value.ToUpper() == "F")
                {
                    objNewValue = (double)0;
                    nUnitClass = UNIT_CLASS.BOOL;
                    nUnit = UNIT.DEFAULT_UNIT;
                    nDetectedFormat = VAL_FORMAT.COMMON;
                }
                else
                {
                    try
                    {
                        // Gauge is tried first because ValueFromNo needs the "No." prefix and
                        // rejects everything else. Gauges and fractions are both taken as inch
                        // lengths.
                        objNewValue = ValueFromNo(Value);
                        nDetectedFormat = VAL_FORMAT.NO;
                        nUnitClass = UNIT_CLASS.LENGTH;
                        nUnit = UNIT.INCH_UNIT;
                    }
                    catch (Exception)
                    {
                        try
                        {
                            // A fraction needs a slash, optionally after a whole number and a
                            // space; "1 3/4" gives 1.75.
                            objNewValue = ValueFromFraction(Value);
                            nDetectedFormat = VAL_FORMAT.FRACTION;
                            nUnitClass = UNIT_CLASS.LENGTH;
                            nUnit = UNIT.INCH_UNIT;
                        }
                        catch (Exception)
                        {

                            // Set before the number test, so both the plain-number path and the
                            // fallback path start as COMMON with the default unit.
                            nDetectedFormat = VAL_FORMAT.COMMON;
                            nUnit = UNIT.DEFAULT_UNIT;

                            try // double number?
                            {
                                // Double? Return it!
                                objNewValue = ParseDouble(Value);
                                // Plain numbers get class NULL, the same class that
                                // TypeDefaultUnitClass gives to DBL.
                                nUnitClass = UNIT_CLASS.NULL;
                            }
                            catch (Exception) // Nope, not a number, it has to be a NUMSTR
                            {
                                double dblNumStrValue = 0;

                                // first parse the translated string
                                foreach (Datasets.UnitManDataSet.NumStrRow dr in ds.NumStr)
                                {
                                    // Each NumStr row names a marker and where it must appear:
                                    // nLoc -1 at the start, 0 anywhere, 1 at the end, compared
                                    // without case; other nLoc values never match. The first row
                                    // whose marker matches and whose text yields a number wins,
                                    // and its class and unit are taken over.
                                    bool contained = false;
                                    switch (dr.nLoc)
                                    {
                                        case -1: contained = Value.ToUpper().StartsWith(dr.strName.ToUpper()); break;
                                        case 0: contained = Value.ToUpper().Contains(dr.strName.ToUpper()); break;
                                        case 1: contained = Value.ToUpper().EndsWith(dr.strName.ToUpper()); break;
                                        default: contained = false; break;
                                    }

                                    // ExtractNumeric reads the number from the whole text, not
                                    // just the part near the marker. For "AB12x3" it skips the
                                    // letters, stops at the x and returns 12.
                                    if (contained && ExtractNumeric(Value, ref dblNumStrValue))
                                    {
                                        objNewValue = dblNumStrValue;
                                        nUnitClass = (UNIT_CLASS)dr.nUnitClass;
                                        nUnit = (UNIT)dr.nUnit;
                                        nDetectedFormat = VAL_FORMAT.NUMSTR;
                                        break;
                                    }
                                }//foreach

                                // ExtractX runs even after a table match. If the text holds only
                                // number characters and x, X or - separators, it succeeds, and its
                                // generic NUMSTR class and default unit replace what the table
                                // gave; "10x20" gives 10.
                                if (ExtractX(Value, ref dblNumStrValue)) // look for non-translated value
                                {
                                    objNewValue = dblNumStrValue;
                                    nUnitClass = UNIT_CLASS.NUMSTR;
                                    nUnit = UNIT.DEFAULT_UNIT;
                                    nDetectedFormat = VAL_FORMAT.NUMSTR; // number strings are usually composed this way
                                }
                                else if (nDetectedFormat != VAL_FORMAT.NUMSTR)
                                {
                                    objNewValue = Value;
                                    nDetectedUnit = UNIT.DEFAULT_UNIT;
                                    nDetectedUnitClass = UNIT_CLASS.TEXT; // It's just regular text. Q.E.Ed.
                                    nDetectedFormat = VAL_FORMAT.COMMON;
                                }
                            }
                        }
                    }
                }

            // Here the caller's preset class and unit take precedence over the detected ones
            // before the final conversion.
            if (nDetectedUnit == UNIT.EMPTY_UNIT) nDetectedUnit = nUnit;
            if (nDetectedUnitClass == UNIT_CLASS.EMPTY) nDetectedUnitClass = nUnitClass;

            // convert to default as per nUnitClass and nUnit
            objNewValue = ValueFromUnit(objNewValue, nDetectedUnitClass, nDetectedUnit);
            return objNewValue;
        }


        public static bool IsNumStr(string Value)
        {
            // Uses the same marker rule as the NumStr search in ValueFromString but only reports
            // whether any marker matches; it does not check that the text holds a number.
            foreach (Datasets.UnitManDataSet.NumStrRow dr in ds.NumStr)
            {
                bool contained = false;
                switch (dr.nLoc)
                {
                    case -1: contained = Value.ToUpper().StartsWith(dr.strName.ToUpper()); break;
                    case 0: contained = Value.ToUpper().Contains(dr.strName.ToUpper()); break;
                    case 1: contained = Value.ToUpper().EndsWith(dr.strName.ToUpper()); break;
                    default: break;
                }

                if (contained)
                {
                    return true;
                }
            }

            return false;

        }

        public static Object ValueFromStringAndUnit(string Value, UNIT_CLASS nForceUnitClass, UNIT nForceUnit, ref VAL_FORMAT nDetectedFormat)
        {
            // Parses text for a class and unit that the caller fixes. Unlike ValueFromString, it
            // tries a plain number first, and a NumStr marker must belong to the forced class and
            // unit. The format ref starts as COMMON and changes when gauge, fraction or NumStr
            // notation is recognised. Only numeric classes are divided by the unit ratio; text,
            // dates and booleans are returned as parsed.
            System.Object objNewValue;
            double dblVal;

            nDetectedFormat = VAL_FORMAT.COMMON;
            switch (nForceUnitClass)
            {
                case UNIT_CLASS.EMPTY:
                    // An EMPTY class yields null, with the format left as COMMON.
                    return null;

                case UNIT_CLASS.TEXT:
                case UNIT_CLASS.CUSTOM:
                    return Value;

                case UNIT_CLASS.DAT:
                    try
                    {
                        // An empty string is kept as "" instead of being parsed, so a blank date
                        // is accepted; other text that cannot be parsed throws
                        // InvalidDateException. Convert.ToDateTime uses the current culture.
                        if (Value.Length > 0) objNewValue = Convert.ToDateTime(Value);
                        else objNewValue = "";
                    }
                    catch (Exception)
                    {
                        throw new InvalidDateException(Value);
                    }
                    break;

                case UNIT_CLASS.BOOL:
                    // Accepts the same words as ValueFromString, the translated True/False or T/F
                    // in any case; anything else throws InvalidBooleanException. The results 1.0
                    // and 0.0 skip unit conversion.
                    if (Value.ToUpper() == Singleton<LRS>.Instance["True", "True"].ToUpper() || Value.ToUpper() == "T")
                    {
                        return (double)1;
                    }
                    else
                        if (Value.ToUpper() == Singleton<LRS>.Instance["False", "False"].ToUpper() || Value.ToUpper() == "F")
                        {
                            return (double)0;
                        }
                        else throw new InvalidBooleanException(Value);


                default: // Double

                    dblVal = 0;

                    try // double
                    {
                        // A plain number comes first here, so "3/4" reaches the fraction attempt
                        // only after ParseDouble fails on the slash.
                        dblVal = ParseDouble(Value);
                    }
                    catch (Exception)
                    {
                        try // No (imperial)
                        {
                            // Gauge and fraction results are taken to be in the forced unit;
                            // unlike ValueFromString, no inch unit is assumed.
                            dblVal = ValueFromNo(Value);
                            nDetectedFormat = VAL_FORMAT.NO;
                        }
                        catch (Exception)
                        {
                            try // Fraction (imperial)
                            {
                                dblVal = ValueFromFraction(Value);
                                nDetectedFormat = VAL_FORMAT.FRACTION;
                            }
                            catch (Exception) // Num Str
                            {
                                foreach (Datasets.UnitManDataSet.NumStrRow dr in ds.NumStr)
                                {
                                    // Without a default branch, contained stays false for nLoc
                                    // values other than -1, 0 and 1.
                                    bool contained = false;
                                    switch (dr.nLoc)
                                    {
                                        case -1: contained = Value.ToUpper().StartsWith(dr.strName.ToUpper()); break;
                                        case 0: contained = Value.ToUpper().Contains(dr.strName.ToUpper()); break;
                                        case 1: contained = Value.ToUpper().EndsWith(dr.strName.ToUpper()); break;
                                    }

                                    if (contained && ExtractNumeric(Value, ref dblVal))
                                    {
                                        // This is a valid NumStr
                                        nDetectedFormat = VAL_FORMAT.NUMSTR;
                                        // A matching marker whose table class or unit differs from
                                        // the forced one throws a mismatch exception at once, with
                                        // no further rows tried. A match with the right class and
                                        // unit stops the search.
                                        if (dr.nUnitClass != (int)nForceUnitClass)
                                            throw new UnitClassMismatchException(Value, nForceUnitClass, (UNIT_CLASS)dr.nUnitClass);
                                        else if (dr.nUnit != (int)nForceUnit)
                                            throw new UnitMismatchException(Value, nForceUnit, (UNIT)dr.nUnit);
                                        else
                                            break;
                                    }
                                }//foreach

                                //Unknown NumStr? Check if there is any X
                                if (nDetectedFormat != VAL_FORMAT.NUMSTR)
                                {
                                    // Without a marker match, ExtractX is the last attempt, and
                                    // text that fails it throws NotNumericException. Unlike in
                                    // ValueFromString, ExtractX is not run after a successful
                                    // marker match.
                                    if (ExtractX(Value, ref dblVal))
                                        nDetectedFormat = VAL_FORMAT.NUMSTR;
                                    else throw new NotNumericException(Value);
                                }
                                
                            }

                        }
                    }

                    // convert to default as per nUnitClass and nUnit
                    objNewValue = ValueFromUnit(dblVal, nForceUnitClass, nForceUnit);

                    break;

            }

            return objNewValue;
        }


        /// <summary>
        /// Inverse of ValueToSI: converts from SI into the class default unit, so 293.15 for
        /// temperature becomes 20.
        /// </summary>
        public static double ValueFromSI(double Value, UNIT_CLASS nUnitClass)
        {
            switch (nUnitClass)
            {
                case UNIT_CLASS.ANGLE:
                    return (ValueFromUnit(Value, UNIT_CLASS.ANGLE, UNIT.RAD_UNIT));

                case UNIT_CLASS.TIME:
                    return (ValueFromUnit(Value, UNIT_CLASS.TIME, UNIT.SEC_UNIT)); // seconds

                case UNIT_CLASS.MASS:
                    return (ValueFromUnit(Value, UNIT_CLASS.MASS, UNIT.KG_UNIT)); // kg

                case UNIT_CLASS.DENSITY:
                    return (ValueFromUnit(Value, UNIT_CLASS.DENSITY, UNIT.KGM3_UNIT)); // kg/m3

                case UNIT_CLASS.TEMPERATURE:
                    return (Value - 273.15); // K

                default:
                    return Value;
            }
        }





        public static string TranslateUnit(string strUnit, Language lang)
        {
            try
            {
                // LRS.LangToSymbol names the UnitTrans column for that language. A language
                // without a column, a unit without a row, an empty translation or any exception
                // all return the input unchanged.
                string strLangText = LRS.LangToSymbol(lang);
                DataColumn  dc = ds.UnitTrans.Columns[strLangText];
                if (dc == null) return strUnit;

                // FindBystrUnit finds the row by its strUnit key, which holds the untranslated
                // unit name.
                DataRow dr = ds.UnitTrans.FindBystrUnit(strUnit);
                if (dr == null) return strUnit;
                else
                {
                    string trans = Convert.ToString(dr[dc]);
                    return (trans == null || trans.Length == 0) ? strUnit : trans;
                }
            }
            catch (Exception)
            {
                return strUnit;
            }
        }

        public static string UnitToString(UNIT_CLASS nUnitClass, UNIT nUnit, Language unitLang = 0)
        {

            try
            {
                // Language 0 means the current LRS language.
                if (unitLang == 0)  unitLang = Singleton<LRS>.Instance.Language;
                // A missing unit row makes Find return null; the exception that follows is
                // rethrown as UnknownUnitException.
                return TranslateUnit(ds.Units.FindByiUnitClassiUnit((int)nUnitClass, (short)nUnit).strUnit, unitLang);
                
            }
            catch (Exception e)
            {
                throw new UnknownUnitException("u=" + nUnit + " uc=" + nUnitClass.ToString() +
                                               "; " + e.Message);
            }
        }



        public static string TranslateUnitBack(string strUnit, Language lang)
        {
            try
            {
                // With language 0, every column of every row is searched for the exact text, and
                // column 0 of the first hit is returned, so a unit can be found from its name in
                // any language.
                if (lang == 0)
                {
                    // The inner FirstOrDefault returns the matching cell or null, so a row counts
                    // when any of its cells has text equal to strUnit.
                    var rowResult = ds.UnitTrans.FirstOrDefault(r => r.ItemArray.FirstOrDefault(item => item.ToString() == strUnit) != null);

                    if(rowResult!=null)
                        return rowResult[0].ToString();
                }
                else
                {

                    string strLangText = LRS.LangToSymbol(lang);
                    if (ds.UnitTrans.Columns[strLangText] == null) return strUnit;

                    // This filter stays on the shared DefaultView after the call; every method
                    // that reads a view sets its own filter first.
                    DataView dv = ds.UnitTrans.DefaultView;
                    dv.RowFilter = strLangText + "='" + FilterValue(strUnit) + "'";
                    if (dv.Count == 0) return strUnit;
                    // Returns the strUnit of the first matching row; a blank value falls through
                    // to returning the input.
                    string strResult = (((Datasets.UnitManDataSet.UnitTransRow)(dv[0].Row)).strUnit);
                    if (!string.IsNullOrWhiteSpace(strResult))
                        return strResult;
                }
            }
            catch (Exception) { }
            // Any failure, or any case without a usable match, returns the text unchanged.
            return strUnit;
        }

        public static void UnitFromString(string strUnit, ref UNIT_CLASS nUnitClass, ref UNIT nUnit)
        {
            // "in" in any case first becomes a double quote and then, like a typed double quote,
            // becomes "in". So "IN", "In", "in" and "\"" all look up the unit named "in".
            if (strUnit.ToUpper() == "IN") strUnit = "\"";
            if (strUnit == "\"") strUnit = "in";
            // Translates from the current language back to the stored name before Units is
            // filtered.
            strUnit = TranslateUnitBack(strUnit, Singleton<LRS>.Instance.Language);

            // The filter matches by name only, so when a name exists in several classes, the first
            // row in view order wins.
            ds.Units.DefaultView.RowFilter = "strUnit = '" + FilterValue(strUnit) + "'";
            if (ds.Units.DefaultView.Count < 1)
            {
                // Try english
                strUnit = TranslateUnitBack(strUnit, 0);
                // The retry searches all translation columns with the text from the first attempt.
                ds.Units.DefaultView.RowFilter = "strUnit = '" + FilterValue(strUnit) + "'";
                if (ds.Units.DefaultView.Count < 1)
                    throw new UnknownUnitException("u='" + strUnit + "'");
            }

            Datasets.UnitManDataSet.UnitsRow unitrow = (Datasets.UnitManDataSet.UnitsRow)ds.Units.DefaultView[0].Row;
            nUnitClass = (UNIT_CLASS)unitrow.iUnitClass;
            nUnit = (UNIT)unitrow.iUnit;            
        }


        public static UNIT UnitFromString(string strUnit, UNIT_CLASS nUnitClass)
        {
            // An empty name means the class's default unit.
            if (strUnit.Length < 1) return UNIT.DEFAULT_UNIT;

            strUnit = TranslateUnitBack(strUnit, Singleton<LRS>.Instance.Language);
            // Unlike the other overload, this one limits the match to one class and does no "in"
            // mapping.
            ds.Units.DefaultView.RowFilter = "strUnit = '" + FilterValue(strUnit) + "' AND iUnitClass=" + (int)nUnitClass;
            if (ds.Units.DefaultView.Count < 1)
                throw new UnknownUnitException("u='" + strUnit + "'");

            Datasets.UnitManDataSet.UnitsRow unitrow = (Datasets.UnitManDataSet.UnitsRow)ds.Units.DefaultView[0].Row;
            return (UNIT)unitrow.iUnit;
        }



        public static bool HasUnit(UNIT_CLASS nUnitClass, UNIT nUnit)
        {
            try
            {
                // Find returns null for a missing class and unit pair, which gives false; lookup
                // errors also give false.
                return (ds.Units.FindByiUnitClassiUnit((int)nUnitClass, (short)nUnit) != null);
            }
            catch (Exception)
            {
                return false;
            }
        }



        public static string UnitClassToSymbol(UNIT_CLASS nUnitClass)
        {
            try
            {
                // strUnitClass holds the untranslated symbol; a missing class row throws, and the
                // error is wrapped as UnknownUnitClassException.
                return ds.UnitClasses.FindByiUnitClass((int)nUnitClass).strUnitClass;
            }
            catch (Exception e)
            {
                throw new UnknownUnitClassException("uc=" + nUnitClass.ToString() + "; " + e.Message);
            }
        }


        public static string UnitClassToString(UNIT_CLASS nUnitClass) // translated
        {
            // The LRS key and its fallback carry the "uc" prefix, which is cut off.
            return Singleton<LRS>.Instance[UC + nUnitClass.ToString(), UC + nUnitClass.ToString()].Substring(UC.Length);           
        }

        public static string UnitClassToString(UNIT_CLASS nUnitClass, Language nLangID) // translated
        {
            // Same as the other overload, but translated into the given language instead of the
            // current one.
            return Singleton<LRS>.Instance[UC + nUnitClass.ToString(), UC + nUnitClass.ToString(), nLangID].Substring(UC.Length);
        }


        public static UNIT_CLASS UnitClassFromSymbol(string strUnitClass)
        {
            // Matches the untranslated symbol stored in UnitClasses; the first row of the filtered
            // view wins.
            ds.UnitClasses.DefaultView.RowFilter = "strUnitClass = '" + FilterValue(strUnitClass) + "'";
            if (ds.UnitClasses.DefaultView.Count < 1)
                throw new UnknownUnitClassException("uc='" + strUnitClass + "'");

            Datasets.UnitManDataSet.UnitClassesRow ucrow = (Datasets.UnitManDataSet.UnitClassesRow)ds.UnitClasses.DefaultView[0].Row;
            return (UNIT_CLASS)ucrow.iUnitClass;
        }

        /// <summary>
        /// Cache that maps translated class names to classes for the language in ucLang; language 0
        /// with a null dictionary means nothing is cached yet.
        /// </summary>
        static Language ucLang = 0;
        static Dictionary<string, UNIT_CLASS> ucNames;

        public static UNIT_CLASS UnitClassFromString(string strUnitClass)
        {
            return UnitClassFromString(strUnitClass, Singleton<LRS>.Instance.Language);
        }

        public static UNIT_CLASS UnitClassFromString(string strUnitClass, Language nLangID)
        {
            // The cache is rebuilt whenever a different language is requested, so alternating
            // between languages rebuilds it every time. Dictionary.Add throws if two classes
            // translate to the same name.
            if (ucLang != nLangID || ucNames == null)
            {
                ucNames = new Dictionary<string, UNIT_CLASS>();
                foreach (Datasets.UnitManDataSet.UnitClassesRow ucr in ds.UnitClasses.Select())
                {
                    ucNames.Add(UnitClassToString((UNIT_CLASS)ucr.iUnitClass, nLangID),
                                (UNIT_CLASS)ucr.iUnitClass);
                }
                ucLang = nLangID;
            }

            // The lookup is exact and case-sensitive; unknown names throw
            // UnknownUnitClassException.
            if (ucNames.ContainsKey(strUnitClass)) return ucNames[strUnitClass];
            throw new UnknownUnitClassException(strUnitClass);
        }

        public static UNIT_CLASS UnitClassFromUnit(string strUnit)
        {
            // Only maps "in" to a double quote, without the second step that UnitFromString takes,
            // and does no translation.
            if (strUnit.ToUpper() == "IN") strUnit = "\"";

            ds.Units.DefaultView.RowFilter = "strUnit = '" + FilterValue(strUnit) + "'";
            // Unknown unit names give CUSTOM instead of an exception.
            if (ds.Units.DefaultView.Count < 1)
                return UNIT_CLASS.CUSTOM;

            Datasets.UnitManDataSet.UnitsRow ucrow = (Datasets.UnitManDataSet.UnitsRow)ds.Units.DefaultView[0].Row;
            return (UNIT_CLASS)ucrow.iUnitClass;
        }

        public static VAR_TYPE UnitClassVarType(UNIT_CLASS nUnitClass)
        {
            // EMPTY is answered without reading the table.
            if (nUnitClass == UNIT_CLASS.EMPTY) return VAR_TYPE.EMPTY;

            try
            {
                // nDataType holds the VAR_TYPE number; a missing class row throws, and the error
                // is wrapped.
                return (VAR_TYPE)ds.UnitClasses.FindByiUnitClass((int)nUnitClass).nDataType;
            }
            catch (Exception e)
            {
                throw new UnknownUnitClassException("uc=" + nUnitClass.ToString() + "; " + e.Message);
            }
        }

        public static Type UnitClassDataType(UNIT_CLASS nUnitClass)
        {
            // Maps the class's data type to a .NET Type through Global.GetDataType.
            return Global.GetDataType(UnitClassVarType(nUnitClass));
        }


        public static SortedList AllUnitClassSymbols()
        {
            // Keyed and sorted by class number; SortedList.Add throws on a duplicate key.
            SortedList result = new SortedList();
            foreach (Datasets.UnitManDataSet.UnitClassesRow ucrow in ds.UnitClasses.Rows)
            {
                result.Add(ucrow.iUnitClass, ucrow.strUnitClass);
            }
            result.TrimToSize();
            return result;
        }


        public static SortedList AllUnitClasses()
        {
            SortedList result = new SortedList();

            // Translate
            foreach (Datasets.UnitManDataSet.UnitClassesRow ucrow in ds.UnitClasses.Rows)
            {
                // The translation key is built from the table symbol, whereas UnitClassToString
                // builds it from the enum name.
                result.Add(ucrow.iUnitClass, Singleton<LRS>.Instance[UC + ucrow.strUnitClass, UC + ucrow.strUnitClass].Substring(UC.Length)); // translated
            }
            result.TrimToSize();
            return result;
        }

        public static SortedList AllUnitClasses(Language nLangID)
        {
            SortedList result = new SortedList();

            // Translate
            foreach (Datasets.UnitManDataSet.UnitClassesRow ucrow in ds.UnitClasses.Rows)
            {
                result.Add(ucrow.iUnitClass, Singleton<LRS>.Instance[UC + ucrow.strUnitClass, UC + ucrow.strUnitClass, nLangID].Substring(UC.Length)); // translated
            }
            result.TrimToSize();
            return result;
        }

        public static string AllUnitClassStrings()
        {
            string result = "";

            // Translate
            foreach (Datasets.UnitManDataSet.UnitClassesRow ucrow in ds.UnitClasses.Rows)
            {
                // Every name, the last included, is followed by "|", as in "A|B|".
                result += Singleton<LRS>.Instance[UC + ucrow.strUnitClass, UC + ucrow.strUnitClass].Substring(UC.Length) + "|"; // translated
            }
            return result;
        }

        public static SortedList AllUnits(UNIT_CLASS nUnitClass)
        {
            SortedList result = new SortedList();

            // Resets the shared Units view filter to the class; rows with an empty unit name are
            // left out of the list.
            ds.Units.DefaultView.RowFilter = "iUnitClass = " + (int)nUnitClass;
            for (int i = 0; i <= ds.Units.DefaultView.Count-1; i++)
            {
                Datasets.UnitManDataSet.UnitsRow unitrow = (Datasets.UnitManDataSet.UnitsRow)ds.Units.DefaultView[i].Row;
                if (unitrow.strUnit.Length > 0)
                    result.Add(unitrow.iUnit, TranslateUnit(unitrow.strUnit, Singleton<LRS>.Instance.Language)); // translated
            }
            result.TrimToSize();
            return result;
        }

        public static string AllUnitStrings(UNIT_CLASS nUnitClass)
        {
            string result = "";

            // Unlike AllUnits, rows with an empty name are kept, which gives an empty entry
            // between pipes.
            ds.Units.DefaultView.RowFilter = "iUnitClass = " + (int)nUnitClass;
            for (int i = 0; i <= ds.Units.DefaultView.Count-1; i++)
            {
                Datasets.UnitManDataSet.UnitsRow unitrow = (Datasets.UnitManDataSet.UnitsRow)ds.Units.DefaultView[i].Row;
                result += TranslateUnit(unitrow.strUnit, Singleton<LRS>.Instance.Language) + "|"; // translated
            }

            return result;
        }

        //**************************************************************************************

        public static double ValueFromNo(string strValue)
        {
            // Converts gauge text "No.<n>" to a number. The prefix must match exactly, and spaces
            // after it are trimmed. Integers follow NO_ZERO + n * NO_STEP, so "No.10" gives 0.06 +
            // 10 * 0.013 = 0.19; the "/0" forms come from a fixed table.
            if (!strValue.StartsWith(NO_STR))
                throw new InvalidNoException("str='" + strValue + "'");

            strValue = strValue.Substring(NO_STR.Length);
            // "/0" forms such as "No.3/0" are looked up here; any other text ending in "/0"
            // throws.
            if (strValue.EndsWith("/0"))
            {
                switch (strValue.Trim())
                {
                    case "7/0":
                        return (0.063);
                    case "6/0":
                        return (0.078);
                    case "5/0":
                        return (0.094);
                    case "4/0":
                        return (0.109);
                    case "3/0":
                        return (0.124);
                    case "2/0":
                        return (0.141);
                    default:
                        throw new InvalidNoException("str='" + strValue + "'");
                }
            }

            switch (strValue.Trim())
            {
                // These four extend the linear rule to n = -3, -2, -1 and 0; for "0000", 0.06 - 3
                // * 0.013 = 0.021. They match NO_VALS, which ValueToNo uses for the reverse
                // direction.
                case "0000":
                    return (0.020999999999999998); // NO_VALS[3] / 1000
                case "000":
                    return (0.034); // NO_VALS[2] / 1000
                case "00":
                    return (0.047); // NO_VALS[1] / 1000
                case "0":
                    return (NO_ZERO);// NO_VALS[0] / 1000
                default:
                    try
                    {
                        // Convert.ToInt32 rejects decimals such as "1.5" with a FormatException,
                        // which is wrapped below. Negative numbers also throw, but an
                        // OverflowException for huge numbers is not wrapped.
                        int intNo = Convert.ToInt32(strValue.Trim());
                        if (intNo < 0) throw new InvalidNoException("no=" + intNo);
                        double _dblReturn = NO_ZERO + (double)intNo * NO_STEP;
                        return _dblReturn;
                    }
                    catch (FormatException e)
                    {
                        throw new InvalidNoException("no='" + strValue + "'; " + e.Message);
                    }
            }
        }

        public static string ValueToNo(double numValue)
        {
            // Reverses ValueFromNo. The value in thousandths, rounded to an integer, is checked
            // against the fixed "/0" table and NO_VALS, then mapped back with n = (value -
            // NO_ZERO) / NO_STEP, rounded. For example, 0.19 gives 190, matches no table entry,
            // and (0.19 - 0.06) / 0.013 = 10 gives "No.10".
            int intNum = Convert.ToInt32(numValue * 1000);
            switch (intNum)
            {
                case 63:
                    return NO_STR + "7/0";
                case 78:
                    return NO_STR + "6/0";
                case 94:
                    return NO_STR + "5/0";
                case 109:
                    return NO_STR + "4/0";
                case 124:
                    return NO_STR + "3/0";
                case 141:
                    return NO_STR + "2/0";
                default:
                    if (intNum == NO_VALS[3])
                        return NO_STR + "0000";
                    if (intNum == NO_VALS[2])
                        return NO_STR + "000";
                    if (intNum == NO_VALS[1])
                        return NO_STR + "00";
                    if (intNum == NO_VALS[0])
                        return NO_STR + "0";

                    // Values between table entries go to the nearest gauge. A value below the
                    // range, such as 0.05 with n near -0.77 rounding to -1, throws
                    // InvalidNoException. Convert.ToInt32 rounds halves to even.
                    int No = Convert.ToInt32((numValue - NO_ZERO) / NO_STEP);
                    if (No < 0)
                        throw new InvalidNoException("no=" + No);

                    return NO_STR + Convert.ToString(No);
            }
        }

        public static double ValueFromFraction(string strValue)
        {
            int intStrPos;
            double dblReturn = 0;
            try
            {
                // A space at index 1 or later splits off a whole part, parsed with the current
                // culture; a leading space is not treated as a separator.
                intStrPos = strValue.IndexOf(" ");
                if (intStrPos >= 1)
                {
                    dblReturn = Convert.ToDouble(strValue.Substring(0, intStrPos));
                    strValue = strValue.Substring(intStrPos + 1);
                }
                else
                    dblReturn = 0;

                // The rest must be "p/q" with something before the slash, or
                // InvalidFractionException is thrown. "1 3/4" gives 1 + 3/4 = 1.75, "5" throws,
                // and "1/0" gives infinity because double division does not throw.
                intStrPos = strValue.IndexOf("/");
                if (intStrPos >= 1)
                {
                    double dblDiv = Convert.ToDouble(strValue.Substring(0, intStrPos));
                    double dblDivBy = Convert.ToDouble(strValue.Substring(intStrPos + 1));
                    dblReturn += dblDiv / dblDivBy;
                }
                else
                    throw new InvalidFractionException("frac='" + strValue + "' ");

                return dblReturn;
            }
            catch (FormatException)
            {
                throw new InvalidFractionException("frac='" + strValue + "' ");
            }
        }

        public static void ShortenFraction(ref int p, ref int q)
        {
            // A zero numerator is returned as it is, since subtracting zero in the loop below
            // would never end.
            if (p == 0) return;

            int minimum = p;
            int maximum = q;

            // Subtraction form of Euclid's algorithm, which needs p and q positive and ends on
            // their greatest common divisor. For 72/192: 192 becomes 120 and then 48, 72 becomes
            // 24, 48 becomes 24, so the divisor is 24 and the result is 3/8.
            while (minimum != maximum)
            {
                if (minimum > maximum)
                    minimum -= maximum;
                else
                    maximum -= minimum;
            }

            p = p / minimum;
            q = q / minimum;
        }

        public static string ValueToFraction(double numValue)
        {
            string result = "";
            double dblInput = numValue;

            // whole numbers
            if (numValue > 1)
            {
                // Only values above 1 get a whole part. Exactly 1 goes through the fraction search
                // and comes out as "1/1", because 192/192 matches.
                result = Convert.ToString(Convert.ToInt32(Math.Floor(numValue))) + " ";
                numValue = numValue - Math.Floor(numValue);
            }

            // fractions
            int intNumValue = Convert.ToInt32(numValue * 100000);
            // The fractional part is compared in steps of 1/100000. A part that rounds to zero
            // returns only the whole part, with its trailing space, or "0".
            if (intNumValue == 0)
            {
                if (result.Length > 0) return result;
                else return "0";
            }

            int p = 0;
            // First tries every multiple of 1/192 at five-decimal precision, which covers halves
            // down to 64ths as well as thirds. For example, 2.375 leaves 0.375, which matches
            // 72/192 and shortens to 3/8, giving "2 3/8".
            int q = 192;

            for (p = 0; p <= 192; p++)
            {
                if (Convert.ToInt32((Convert.ToDouble(p) / q) * 100000) == intNumValue)
                {
                    ShortenFraction(ref p, ref q);
                    return result + Convert.ToString(p) + "/" + Convert.ToString(q);
                }
            }

            // Otherwise it looks for a repeating decimal: if x * 10^i - x is an integer k within
            // 1e-5, then x = k / (10^i - 1). For 1/9, rounded to 0.111111, i = 1 gives 1.11111 -
            // 0.111111 = 0.999999, which rounds to 1, so the result is 1/9.
            numValue = SmartRound(numValue, ROUND_DIGITS);

            for (int i = 1; i <= ROUND_DIGITS; i++)
            {
                double dblAnswerMinus = Math.Pow(10, Convert.ToDouble(i));
                double dblAnswerPlus = (numValue * dblAnswerMinus) - numValue;
                double dblRemain = Math.Floor(SmartRound(dblAnswerPlus, ROUND_DIGITS - 1));
                if (Math.Abs(dblAnswerPlus - dblRemain) < (1 / Math.Pow(10, ROUND_DIGITS - 1)))
                {
                    p = Convert.ToInt32(dblRemain);
                    q = Convert.ToInt32(dblAnswerMinus - 1);
                    ShortenFraction(ref p, ref q);
                    return result + Convert.ToString(p) + "/" + Convert.ToString(q);
                }
            }
            // If no fraction is found, the original number, whole part included, is returned as
            // plain text.
            return Convert.ToString(dblInput);
        }

        // The current UnitMan handles only No. and Fraction for imperial length values
        // If you add more imperial units, restructure the code!
        public static bool ExtractNumeric(string strVal, ref double numVal)
        {
            // Reads a number out of mixed text. Characters in neither set, such as letters, are
            // skipped, the first delimiter ends the scan, and a leading '#' makes the result a
            // gauge. "#12 wire" reads "12" and returns ValueFromNo("No.12") = 0.216. Since '-' is
            // a delimiter, "-5" leaves nothing and returns false.
            numVal = 0;
            int i = 0;
            string strNumVal = "";
            bool bNo = false;

            //parse number parts
            for (i = 0; i <= strVal.Length - 1; i++)
            {
                if (i == 0 && strVal[0] == '#') bNo = true;
                else
                    if (strDelimiters.IndexOf(strVal[i]) >= 0) break;
                    else if (strAllowedChars.IndexOf(strVal[i]) >= 0)
                        strNumVal = strNumVal + strVal[i].ToString();
            }

            strNumVal = strNumVal.Trim();
            if (strNumVal.Length < 1) return false;

            if (bNo)
            {
                try
                {
                    numVal = ValueFromNo(NO_STR + strNumVal);
                }
                catch (InvalidNoException) { return false; }
            }
            else
            {
                // Test if numeric value
                try // numeric
                {
                    // Tries the current culture first, then the text with points swapped for
                    // commas, then a fraction such as "3/4".
                    numVal = Convert.ToDouble(strNumVal);
                }
                catch (FormatException)
                {
                    try // no fraction characters but a decimal point?
                    {
                        numVal = Convert.ToDouble(strNumVal.Replace('.', ','));
                    }
                    catch (FormatException)
                    {
                        try // no decimal point but a fraction?
                        {
                            numVal = ValueFromFraction(strNumVal);
                        }
                        catch (InvalidFractionException) { return false; }
                    }
                }
            }

            return true;
        }


        /// <summary>
        /// Accepts only text made of number characters and x, X or -, and returns the number before
        /// the first such separator; any other character makes it fail at once. For "10x20" it
        /// collects "1020", cuts at index 2 and returns 10. "10x20mm" fails on the 'm', and "-5"
        /// leaves nothing before the separator, so it also returns false.
        /// </summary>
        public static bool ExtractX(string strVal, ref double numVal)
        {
            numVal = 0;
            int i = 0;
            string strNumVal = "";
            int xStart = -1;

            //parse number parts
            for (i = 0; i <= strVal.Length - 1; i++)
            {
                if ("xX-".IndexOf(strVal[i]) >= 0)
                {
                    if (xStart < 0) xStart = i;
                    continue;
                }
                else if (strAllowedChars.IndexOf(strVal[i]) >= 0)
                    strNumVal = strNumVal + strVal[i].ToString();
                else return false;
            }

            // The cut index is a position in the input. It lines up with the collected text
            // because every character before the first separator was kept.
            if (xStart >= 0) strNumVal = strNumVal.Substring(0, xStart);

            strNumVal = strNumVal.Trim();
            if (strNumVal.Length < 1)
                return false;

            // Test if numeric value
            try
            {
                numVal = Convert.ToDouble(strNumVal);
            }
            catch (FormatException)
            {
                try
                {
                    numVal = Convert.ToDouble(strNumVal.Replace('.', ','));
                }
                catch (FormatException)
                {
                    try
                    {
                        numVal = ValueFromFraction(strNumVal);
                    }
                    catch (InvalidFractionException)
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        public static VAR_TYPE TypeFromString(string strType)
        {
            // The lookup ignores case through upper-casing and accepts both translated type names
            // and enum names.
            if (TypeMap.ContainsKey(strType.ToUpper()))
                return TypeMap[strType.ToUpper()];
            else
                throw new NotSupportedException("type='" + strType + "'");
        }

        public static string TypeToString(VAR_TYPE nType)
        {
            string strType = "";
            try
            {
                // "dt" plus the enum name is both the LRS key and its fallback, and the prefix is
                // cut off. A result of "#", an exception or an empty text falls back to the enum
                // name.
                strType = Singleton<LRS>.Instance[DT + nType.ToString(), DT + nType.ToString()].Substring(DT.Length); //translated
                if (strType == "#") strType = "";
            }
            catch { strType = ""; }

            if (string.IsNullOrEmpty(strType)) strType = nType.ToString();

            return strType;
        }


        // Some predefined default unit classes for data types
        public static UNIT_CLASS TypeDefaultUnitClass(VAR_TYPE nType)
        {
            // DBL maps to NULL, the class that ValueFromString gives plain numbers; types not
            // listed, EMPTY included, map to EMPTY.
            switch (nType)
            {
                case VAR_TYPE.BOOL:
                    return UNIT_CLASS.BOOL;
                case VAR_TYPE.DAT:
                    return UNIT_CLASS.DAT;
                case VAR_TYPE.DBL:
                    return UNIT_CLASS.NULL;
                case VAR_TYPE.STR:
                    return UNIT_CLASS.TEXT;
                default:
                    return UNIT_CLASS.EMPTY;
            }
        }

        /// <summary>
        /// Thousandths for the gauges "0", "00", "000" and "0000" under the linear rule: 60, 47, 34
        /// and 21. Static initialisers run in textual order, but this one uses only constants, so
        /// its place after the methods does not matter.
        /// </summary>
        private static int[] NO_VALS = new int[]
        {
            Convert.ToInt32(NO_ZERO * 1000),
            Convert.ToInt32((NO_ZERO - NO_STEP) * 1000),
            Convert.ToInt32((NO_ZERO - 2 * NO_STEP) * 1000),
            Convert.ToInt32((NO_ZERO - 3 * NO_STEP) * 1000)
        };

        /// <summary>
        /// Built once on the first use of the class, so it calls the LRS singleton during type
        /// initialisation, and a failure there surfaces as a TypeInitializationException. It keeps
        /// the type names of the language active at that moment and is not updated when the
        /// language changes. Each type has an upper-case translated name and its enum name. The
        /// fallback key contains "#", so an untranslated name becomes "#BOOL" and so on.
        /// </summary>
        private static Dictionary<string, VAR_TYPE> TypeMap = new Dictionary<string, VAR_TYPE>()
        {
            { Singleton<LRS>.Instance[DT + VAR_TYPE.BOOL.ToString(), DT + "#" + VAR_TYPE.BOOL.ToString()].Substring(DT.Length).ToUpper(), VAR_TYPE.BOOL },
            { VAR_TYPE.BOOL.ToString().ToUpper(), VAR_TYPE.BOOL },
            { Singleton<LRS>.Instance[DT + VAR_TYPE.DAT.ToString(), DT + "#" + VAR_TYPE.DAT.ToString()].Substring(DT.Length).ToUpper(), VAR_TYPE.DAT },
            { VAR_TYPE.DAT.ToString().ToUpper(), VAR_TYPE.DAT },
            { Singleton<LRS>.Instance[DT + VAR_TYPE.DBL.ToString(), DT + "#" + VAR_TYPE.DBL.ToString()].Substring(DT.Length).ToUpper(), VAR_TYPE.DBL },
            { VAR_TYPE.DBL.ToString().ToUpper(), VAR_TYPE.DBL },
            { Singleton<LRS>.Instance[DT + VAR_TYPE.STR.ToString(), DT + "#" + VAR_TYPE.STR.ToString()].Substring(DT.Length).ToUpper(), VAR_TYPE.STR },
            { VAR_TYPE.STR.ToString().ToUpper(), VAR_TYPE.STR }
        };
    }
}

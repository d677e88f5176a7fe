/*
 * Stores a closed numeric range with the smaller bound first, and converts it to and from text.
 * Parsing strips outer brackets and splits on ';' or '~'. If neither is present it splits on a
 * hyphen, skipping a leading minus sign. CompareTo reports whether a single number lies below,
 * inside or above the range. SmapInterval keeps a text label beside each numeric bound, and when
 * the numbers cannot be parsed it keeps the labels with NaN bounds.
 */
using System;

namespace AlleVia.Common.Streams
{
    /// <summary>
    /// Lower値以上Upper値以下の範囲を定義するのクラス
    /// </summary>
    public class Interval : IComparable
    {
        /// <summary>
        /// Shared by the parsing methods: brackets are stripped from both ends of the whole string
        /// and again from each half.
        /// </summary>
        public static char[] strBrackets = new char[] { '(', ')', '[', ']', '{', '}' };
        public static char[] strDelims = new char[] { ';', '~' };
        protected double lower;
        protected double upper;
        public Interval() { lower = upper = 0; }
        public Interval(double bound1, double bound2)
        {
            SetBounds(bound1, bound2);
        }
        public Interval(string str) { FromString(str); }
        /// <summary>
        /// 範囲の下限値
        /// </summary>
        public double LBound { get { return lower; } }
        /// <summary>
        /// 範囲の上限値
        /// </summary>
        public double UBound { get { return upper; } }
        /// <summary>
        /// 範囲を指定する
        /// </summary>
        public void SetBounds(double bound1, double bound2)
        {
            // Swapping makes argument order irrelevant: (5, 2) and (2, 5) both give lower 2 and
            // upper 5.
            if (bound1 <= bound2)
            {
                lower = bound1; upper = bound2;
            }
            else
            {
                lower = bound2; upper = bound1;
            }
        }
        #region IComparable メンバ

        /// <summary>
        /// 大小を比較する
        /// </summary>
        /// <param name="obj">比較対象</param>
        /// <returns></returns>
        public int CompareTo(Object obj)
        {
            double v = Convert.ToDouble(obj);
            // obj < Lowerの場合
            if (v < lower)
            {
                return 1;
            }
            // obj > Upperの場合
            if (v > upper)
            {
                return -1;
            }
            return 0;
        }

        #endregion
        public override String ToString()
        {
            return ToString("W");

        }
        public virtual String ToString(string fmt)
        {
            switch (fmt)
            {
                case "M":
                    return "(" + lower.ToString() + " ; " + upper.ToString() + ")";
                case "W":
                    return lower.ToString() + " ~ " + upper.ToString();
                default:
                    return lower.ToString() + " - " + upper.ToString();


            }
        }
        protected String[] DivideString(String str)
        {
            // Trimming comes before splitting, so "[1 ~ 4]" becomes "1 ~ 4" and splits into "1 "
            // and " 4". The count 2 leaves any later delimiter in the second part.
            str = str.Trim().Trim(strBrackets);
            String[] sAry = str.Split(strDelims, 2);
            // Intervalを示す文字列でなかったら、ハイフンで区切ることを試す
            if (sAry.Length != 2)
            {
                // A leading hyphen is read as the lower bound's minus sign, so the search starts
                // after it. "-3-5" splits at index 2 into "-3" and "5", while "3--5" gives "3" and
                // "-5".
                int pos = 0;
                if (str.StartsWith("-"))
                {
                    pos = str.IndexOf('-', 1);
                }
                else
                {
                    pos = str.IndexOf('-', 0);
                }

                if (pos < 0)
                {
                    throw new InvalidIntervalException(str);
                }
                sAry = new string[] { str.Substring(0, pos), str.Substring(pos + 1) };
            }
            return sAry;
        }
        public virtual void FromString(String str)
        {
            String[] sAry = DivideString(str);
            // Each half is trimmed again because outer trimming leaves inner brackets: "(1) ~ (4)"
            // yields halves "1) " and " (4". SetBounds then reorders the parsed values.
            SetBounds(
                Convert.ToDouble(sAry[0].Trim().Trim(strBrackets)),
                Convert.ToDouble(sAry[1].Trim().Trim(strBrackets)));
        }
    }
    /// <summary>
    /// スモールマップにおけるInterval
    /// </summary>
    public class SmapInterval : Interval
    {
        /// <summary>
        /// SetBounds keeps each label paired with its number when the bounds are swapped.
        /// </summary>
        public string strLower;
        public string strUpper;

        public SmapInterval(double num1, string str1, double num2, string str2)
        {
            SetBounds(num1, str1, num2, str2);
        }

        public SmapInterval(string str)
        {
            FromString(str);
        }
        public void SetBounds(double num1, string str1, double num2, string str2)
        {
            if (num1 <= num2)
            {
                lower = num1; strLower = str1; upper = num2; strUpper = str2;
            }
            else
            {
                lower = num2; strLower = str2; upper = num1; strUpper = str1;
            }
        }
        public override string ToString(string fmt)
        {
            // 文字が同じだったら、数値は無視する
            if (strLower.ToUpper() == strUpper.ToUpper())
            {
                return strLower;
            }
            switch (fmt)
            {
                case "M":
                    return "(" + strLower + " ; " + strUpper + ")";
                case "W":
                    return strLower + " ~ " + strUpper;
                default:
                    return strLower + " - " + strUpper;


            }
        }
        public override void FromString(string str)
        {
            String[] sAry = DivideString(str);
            // Labels are only whitespace-trimmed, so an inner bracket stays in a label while its
            // number is parsed without it.
            try
            {
                SetBounds(
                    Convert.ToDouble(sAry[0].Trim().Trim(Interval.strBrackets)),
                    sAry[0].Trim(),
                    Convert.ToDouble(sAry[1].Trim().Trim(Interval.strBrackets)),
                    sAry[1].Trim());
            }
            catch (Exception)
            {

                // Non-numeric halves give NaN bounds but keep their labels for ToString. An
                // InvalidIntervalException from DivideString is raised before the try and is not
                // caught here.
                SetBounds(double.NaN, sAry[0].Trim(), double.NaN, sAry[1].Trim());
            }


        }

    }
    /// <summary>
    /// Intervalに共通なエラー
    /// </summary>
    public class InvalidIntervalException : MultiLangException
    {
        /// <summary>
        /// Receives the trimmed text that DivideString could not split.
        /// </summary>
        public InvalidIntervalException(string det)
            : base(det)
        {
        }
    }


}

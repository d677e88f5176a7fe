/*
 * Represents a version as one packed integer, major × 1,000,000 + minor × 1,000 + revision, kept
 * next to a display string. Constructors fill both fields from numbers, from text through
 * FromString, or from a packed value through FromInteger. Major, Minor and Revision unpack the
 * integer. Equals, IsNewerThan, IsOlderThan and CompareTo look only at the integer, never at the
 * string. Text parts after the first are read as decimal fractions, so "5.5" and "5.500" both give
 * minor 500.
 */
using System;
using System.Globalization;

namespace AlleVia.Common
{
	/// <summary>
	/// Lightweight replacement for System.Version
	/// </summary>
    [Serializable]
	public class SmapVersion : IComparable
	{
        /// <summary>
        /// The value or zero
        /// </summary>
        protected int m_int;

        /// <summary>
        /// The current string
        /// </summary>
        protected string m_str;

		public SmapVersion() 
		{ 
            m_int = 0; m_str = "";
		}

		public SmapVersion(string str) 
		{
			this.FromString(str);
        }
        internal static int Pow10(int exp)
        {
            if (exp < 0) return 0;
            if (exp==0) return 1;
            return 10 * Pow10(exp - 1);
        }
        internal static int Min(int a, int b)
        {
            return a <= b ? a : b;
        }

        public SmapVersion(int maj, int min)
        {
            // int.MaxValue / 10^6 is 2147, so a major of 2147 or more is rejected before it is
            // multiplied by 10^6.
            if (maj >= int.MaxValue / Pow10(6)) throw new ArgumentException("major>2100");
            if (min >= 1000) throw new ArgumentException("minor>999");

            // Example: (5, 5) packs to 5005000 and prints as "5.005", matching FromString; (1, 0)
            // prints "1.0".
            m_int = maj * Pow10(6) + min*Pow10(3);
            m_str = maj + "." + (min == 0 ? "0" : min.ToString("000"));

         }
        public SmapVersion(int maj, int min, int rev)
        {
            if (maj >= int.MaxValue / Pow10(6)) throw new ArgumentException("major>2100");
            if (min >= 1000) throw new ArgumentException("minor>999");
            if (rev >= 1000) throw new ArgumentException("revision>999");
            m_int = maj * Pow10(6) + min * Pow10(3) + rev;

            // Minor and revision print as three digits. With revision 0 only the minor prints, and
            // once minor is at least 10 one trailing zero is trimmed: (5, 500, 0) gives "5.50" and
            // (5, 5, 7) gives "5.005.007".
            if (rev > 0)
                m_str = maj + "." + min.ToString("000") + "." + rev.ToString("000");
            else
            {
                m_str = maj + "." + min.ToString("000");
                if (min >= 10 && m_str.EndsWith("0")) m_str = m_str.Substring(0, m_str.Length - 1);
            }
        }

        public SmapVersion(int @int)
		{
            this.FromInteger(@int);
        }
        /// <summary>
        /// Runs the same parse as FromString but leaves the object unchanged and returns false
        /// instead of throwing. Null or blank text, more than three parts, a part longer than three
        /// characters, and an unparseable or negative part all give false.
        /// </summary>
        public static bool CheckFormat(string str)
        {
            try
            {
                str = str.Trim();
                if (str.Length < 1) return false;

                string[] parts = str.Trim().Split(new char[] { '.' });
                if (parts.Length > 3) return false;

                int p;
                int s = 0;

                for (int i = 0; i <= Min(parts.Length, 3)-1; i++)
                {
                    if (parts[i].Length > 3) return false;
                    p = 0;
                    // The first part is a plain integer. Later parts are prefixed with "0" and the
                    // current culture's decimal separator and read as fractions, so "5" gives 0.5
                    // × 1000 = 500 and "05" gives 50.
                    if (i == 0) p = Convert.ToInt32(parts[i]);
                    else p = Convert.ToInt32(1000.0 * Convert.ToDouble("0" + CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator + parts[i]));
                    if (p < 0) return false;
                    s += p * Pow10(6 - i * 3);
                }
                return true;
            }
            catch (Exception) { return false; };
        }
		/// <summary>
		/// Stores the trimmed text verbatim as the display string, then rebuilds the packed integer
		/// from zero, scaling part i by 10^(6−3i). For example "2.1.3" gives 2,000,000 + 100,000 +
		/// 300 = 2,100,300. Any failure, including null or blank input, ends as
		/// InvalidVersionException.
		/// </summary>
		public void FromString(string str) 
		{
            try
            {
                if (str.Length < 1) throw new ArgumentException();
                m_str = str.Trim();
                string[] parts = str.Trim().Split(new char[] { '.' });
                if (parts.Length > 3) throw new Exception("'.'>3x");
 
                int p;
                m_int = 0;

                for (int i = 0; i <= Min(parts.Length, 3)-1; i++)
                {
                    if (parts[i].Length > 3) throw new Exception(parts[i] + " > 999");
                    p = 0;
                    try
                    {
                        if (i == 0) p = Convert.ToInt32(parts[i]);
                        else p = Convert.ToInt32(1000.0 * Convert.ToDouble("0" + CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator + parts[i]));
                    }
                    catch (Exception) { throw new ArgumentException(parts[i]); }
                    if (p < 0) throw new Exception(p + "<0 [" + parts[i] + "]");
                    m_int +=p * Pow10(6-i*3);
                }
            }
            catch (Exception ex)
            {
                throw new InvalidVersionException(str,ex.Message);
            }

		}

        /// <summary>
        /// Formats a part as three digits and drops one trailing zero, so 500 becomes "50", 50
        /// becomes "05" and 5 becomes "005". FromString reads these back as 500, 50 and 5.
        /// </summary>
        private string VerPartDisp(int v)
        {
            string res = v.ToString("000");
            if (res.EndsWith("0")) res=res.Substring(0,res.Length-1);
            return res;
        }

		/// <summary>
		/// Rebuilds the display string from the packed value and appends the revision only when it
		/// is non-zero. For example 5,500,000 gives "5.50". Negative values are rejected.
		/// </summary>
		public void FromInteger(int @int) 
		{
            if (@int < 0) throw new ArgumentException("int<0");
            m_int = @int;
            // String part
            m_str = Major.ToString();
            m_str = m_str + "." + VerPartDisp(Minor);
            if (Revision > 0) m_str = m_str + "." + VerPartDisp(Revision);
        }

		public override String ToString()
		{
            return m_str;
		}
		public int ToInteger() 
		{
            return m_int;
		}
		public Version ToVersion() 
		{
            return Revision > 0 ? new Version(Major, Minor, Revision) : new Version(Major, Minor);
		}

		public int Major 
		{ 
			get 
			{
                return (m_int%Pow10(9))/(Pow10(6));
			}
		}
		public int Minor 
		{ 
			get 
			{
                return (m_int%Pow10(6))/(Pow10(3)); 
			}
		}
		public int Revision 
		{ 
			get 
			{
                return m_int % Pow10(3);
			}
		}

		/// <summary>
		/// Only the packed integers are compared, so versions made from "5.5" and "5.500" are equal
		/// even though their strings differ.
		/// </summary>
		public bool Equals(SmapVersion ver) 
		{
            return(m_int == ver.m_int);
		}
		public bool IsNewerThan(SmapVersion ver) 
		{
            return (m_int > ver.m_int);
		}
		public bool IsOlderThan(SmapVersion ver) 
		{
            return (m_int < ver.m_int);
		}

        #region IComparable Members

        /// <summary>
        /// Comparable will do
        /// </summary>
        public int CompareTo(object obj)
        {
            // A null or non-SmapVersion argument throws ArgumentException; otherwise ordering
            // follows the packed integer.
            SmapVersion ver = obj as SmapVersion;
            if (ver == null) throw new ArgumentException();
            if (ver.m_int == m_int) return 0;
            if (ver.m_int > m_int) return -1;
            return 1;
        }

        #endregion
    }

    public class InvalidVersionException : MultiLangException
    {
        public InvalidVersionException(string ver, string det)
            : base("'" + ver + "'; " + det)
        { }
    }

}

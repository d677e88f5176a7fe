/*
 * Declares the library's error types, each derived from MultiLangException and adding only
 * constructors. Most pass an optional detail string straight to the base constructor.
 */
using System;

namespace AlleVia.Common.Streams
{
    /// <summary>
    /// 特性が存在しないときに発生する例外
    /// </summary>
    public class NoCharacteristicException : MultiLangException
    {
        public NoCharacteristicException() : base()
        {
        }
    }


    /// <summary>
    /// 特性の値が重複していたときに発生する例外
    /// </summary>
    public class DuplicateCharValuesException : MultiLangException
    {
        public DuplicateCharValuesException(string det) : base(det)
        {
        }
    }

    /// <summary>
    /// 特性の属性で、デフォルトが抜けていたときに発生する例外
    /// </summary>
    public class NoDefaultLangDataException : MultiLangException
    {
        /// <summary>
        /// Two constructors let this be raised with or without a detail string.
        /// </summary>
        public NoDefaultLangDataException
            (string file) :
            base(file)
        {
        }
        public NoDefaultLangDataException() : base() { }

    }

    /// <summary>
    /// 特性表現用のシンボル定数に、置き換え対象のものが存在していなかった
    /// ことで発生する例外
    /// </summary>
    public class UnknownCharException : MultiLangException
    {
        public UnknownCharException
            (string file) :
            base(file)
        {
        }
    }

    /// <summary>
    /// 特性表現用のシンボル定数に、システムが決めた単位数を超える文字が
    /// 定義されていることで発生する例外
    /// </summary>
    public class TooManyCharsException : MultiLangException
    {
        public TooManyCharsException
            (string file) :
            base(file)
        {
        }
    }

    /// <summary>
    /// GUIDから該当するデータが見つからない場合に発生させる例外
    /// </summary>
    public class GuidNotFoundException : MultiLangException
    {
        public GuidNotFoundException(GUID_TYPE gt, string guid)
        {
            // The implicit parameterless base constructor runs first. This constructor then sets
            // m_details itself as "kind: guid", where String.Format takes the kind text from gt's
            // ToString.
            m_details = String.Format("{0}: {1}", gt, guid);
        }
    }
}

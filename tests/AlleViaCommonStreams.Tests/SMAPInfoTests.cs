/*
 * Round-trips a single-stream SMAPInfo through a temporary compound file and checks the rules
 * around it. Property names in a language the part lacks make Check fail and Write throw. A
 * read-only file is refused, reading a missing language adds nothing, and a part path is built
 * from the part data.
 */
using System.Data;
using System.IO;
using AlleVia.Common;
using AlleVia.Common.Streams;
using Xunit;

namespace AlleViaCommonStreams.Tests
{
	public class SMAPInfoTests
	{
		/// <summary>
		/// A single part in English and German: category path, part names, a text constant, an
		/// interval and a vector.
		/// </summary>
		static SMAPInfo NewPart()
		{
			SMAPInfo si = new SMAPInfo(STREAM_TYPE.SINGLESTREAM);
			si.stream.SH.PartVersion = new SmapVersion(2, 1);
			foreach (Language l in new[] { Language.English, Language.German })
			{
				si.ss.LH(l).strCatPath = l == Language.English ? "Fasteners\\Bolts" : "Verbindungselemente\\Schrauben";
				si.ss.LD(l).strPartName = l == Language.English ? "Hex bolt" : "Sechskantschraube";
				si.ss.LD(l).strPartFileName = "bolt.par";
			}
			AddItem(si, "Material", "Werkstoff", MULTI_VAL_CLASS.NO_MULTI, UNIT_CLASS.TEXT, UNIT.DEFAULT_UNIT, "8.8");
			AddItem(si, "Length", "Länge", MULTI_VAL_CLASS.INTERVAL, UNIT_CLASS.LENGTH, UNIT.MM_UNIT, 0.01, 0.05);
			AddItem(si, "Sizes", "Größen", MULTI_VAL_CLASS.VECTOR, UNIT_CLASS.LENGTH, UNIT.MM_UNIT, 0.006, 0.008, 0.01);
			return si;
		}

		/// <summary>
		/// Adds one property at part 0 in English, storing strings as text and any other value as a
		/// double, then gives it a German name by its iProp.
		/// </summary>
		static void AddItem(SMAPInfo si, string en, string de, MULTI_VAL_CLASS mvc, UNIT_CLASS uc, UNIT u, params object[] vals)
		{
			PropItem pi = si.pm.NewItem(0, Language.English);
			pi.strName = en;
			pi.nUnitClass = uc;
			pi.nUnit = u;
			pi.nMultiValClass = mvc;
			pi.nValSum = vals.Length;
			for (int i = 0; i < vals.Length; i++)
			{
				if (vals[i] is string) pi.setVal((string)vals[i], i); else pi.setVal((double)vals[i], i);
			}
			si.pm.SetItem(pi);
			si.pm.setName(Language.German, pi.iProp, de);
		}

		[Fact]
		public void WriteReadDeleteSmapInfo()
		{
			using (CompoundFile f = new CompoundFile())
			{
				SMAPInfo si = NewPart();
				si.Write(f.Path);
				Assert.True(si.HasStream(f.Path));

				SMAPInfo rd = new SMAPInfo();
				rd.Read(f.Path);
				Assert.Equal(STREAM_TYPE.SINGLESTREAM, rd.nStreamType);
				// Langs comes back in the order English, German; items are fetched by property
				// index, part index and language.
				Assert.Equal(new[] { Language.English, Language.German }, rd.Langs);
				Assert.Equal("Fasteners\\Bolts", rd.ss.LH(Language.English).strCatPath);
				Assert.Equal("Sechskantschraube", rd.ss.LD(Language.German).strPartName);
				Assert.Equal(3, rd.pm.nPropSum);
				PropItem text = rd.pm.GetItem(0, 0, Language.German);
				Assert.Equal("Werkstoff", text.strName);
				Assert.Equal("8.8", text.strVal());
				PropItem interval = rd.pm.GetItem(1, 0, Language.English);
				Assert.Equal(MULTI_VAL_CLASS.INTERVAL, interval.nMultiValClass);
				Assert.Equal(UNIT.MM_UNIT, interval.nUnit);
				Assert.Equal(new[] { 0.01, 0.05 }, new[] { interval.numVal(0), interval.numVal(1) });
				PropItem vector = rd.pm.GetItem(2, 0, Language.English);
				Assert.Equal(3, vector.nValSum);
				Assert.Equal(new[] { 0.006, 0.008, 0.01 }, new[] { vector.numVal(0), vector.numVal(1), vector.numVal(2) });

				SMAPInfo.DeleteAll(f.Path);
				Assert.False(rd.HasStream(f.Path));
			}
		}

		[Fact]
		public void CheckRejectsMismatchedLanguages()
		{
			using (CompoundFile f = new CompoundFile())
			{
				SMAPInfo si = NewPart();
				// French names the first property while the part names exist only in English and
				// German. Check therefore fails, Write throws, and the file stays without the
				// stream.
				si.pm.setName(Language.French, 0, "Matériau");
				Assert.False(si.Check());
				Assert.Throws<InvalidSmapInfoException>(() => si.Write(f.Path));
				Assert.False(si.HasStream(f.Path));
			}
		}

		[Fact]
		public void WriteRefusesReadOnlyFile()
		{
			using (CompoundFile f = new CompoundFile())
			{
				// The file's Dispose sets the attributes back to Normal before deleting, so the
				// read-only flag does not block cleanup.
				File.SetAttributes(f.Path, FileAttributes.ReadOnly);
				Assert.Throws<ReadOnlyException>(() => NewPart().Write(f.Path));
			}
		}

		[Fact]
		public void ReadingALanguageAddsNone()
		{
			SMAPInfo si = NewPart();
			// Reading LH and LD for French yields empty strings but does not make French one of
			// the part's languages.
			Assert.Equal("", si.ss.LH(Language.French).strCatPath);
			Assert.Equal("", si.ss.LD(Language.French).strPartName);
			Assert.False(si.HasLang(Language.French));
		}

		[Fact]
		public void PartPathOfSingleStream()
		{
			SMAPInfo si = NewPart();
			si.StreamVersion = new System.Version(10, 0);
			// With the part folder emptied, the expected path joins Bolts, which matches the last
			// segment of the English category path, with a file name that carries part version 2.1
			// as _v2.001.
			si.ss.LD(Language.English).strPartFolder = "";
			Assert.Equal(Path.Combine("Bolts", "bolt_v2.001.par"), si.ss.LD(Language.English).strPartPath(true));
		}

		[Fact]
		public void PathNeedRepairOnlyWithInvalidString()
		{
			// A path holding the non-ASCII character U+00EF needs repair; a plain ASCII path does
			// not.
			Assert.True(LangData.PathNeedRepair("Bolts\\\u00efecrou.par"));
			Assert.False(LangData.PathNeedRepair("Bolts\\bolt.par"));
		}
	}
}

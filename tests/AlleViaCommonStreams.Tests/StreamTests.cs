/*
 * Writes three kinds of multi-variant stream to a temporary compound file and reads each back into
 * a new object: a multi-stream SMAPInfo with its GenStream, a BCStream and a PipingStream. The BC
 * and piping tests also split one variant out with Separate. This gives a single stream whose item
 * sits at variant 0.
 */
using System.IO;
using System.Linq;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.Streams.Datasets;
using Xunit;
using BC_ATTR = AlleVia.Common.Streams.BCStream.BC_ATTR;

namespace AlleViaCommonStreams.Tests
{
	public class StreamTests
	{
		[Fact]
		public void MultiPartFileKeepsGenStreamVariants()
		{
			using (CompoundFile f = new CompoundFile(".par"))
			{
				SMAPInfo si = new SMAPInfo(STREAM_TYPE.MULTISTREAM);
				si.stream.SH.PartVersion = new SmapVersion(1, 0);
				si.ms.LH(Language.English).strCatPath = "Fasteners\\Nuts";
				PropItem pi = si.pm.NewItem(0, Language.English);
				pi.strName = "Size";
				// Builds two variants, Nut M10 and Nut M12; one PropItem is reused, with iPart and
				// the value changed before each SetItem.
				for (int i = 0; i < 2; i++)
				{
					si.ms.SD(i).nPriority = 1;
					si.ms.LD(Language.English, i).strPartName = "Nut M" + (10 + 2 * i);
					si.ms.LD(Language.English, i).strPartFileName = "nut" + i + ".par";
					pi.iPart = i;
					pi.setVal("M" + (10 + 2 * i));
					si.pm.SetItem(pi);
				}
				si.gs = new GenStream();
				GenStreamSet gds = si.gs.gds;
				for (int i = 0; i < 2; i++)
				{
					// Each variant gets two variables, a thread and a custom property, with values
					// 10 + 2i, 8 + 2i and M10 or M12.
					gds.Vars.Rows.Add(i, "d", 10.0 + 2 * i, "mm");
					gds.Vars.Rows.Add(i, "m", 8.0 + 2 * i, "mm");
					gds.Threads.Rows.Add(i, "Thread1", "M" + (10 + 2 * i));
					gds.Props.AddPropsRow(0, i, (int)PROP_CLASS.CUSTOM, 0, "Finish", i == 0 ? "zinc" : "plain");
				}
				si.Write(f.Path);

				SMAPInfo rd = new SMAPInfo();
				rd.Read(f.Path);
				Assert.Equal(STREAM_TYPE.MULTISTREAM, rd.nStreamType);
				Assert.Equal(2, rd.ms.nPartCount);
				Assert.Equal("Nut M12", rd.ms.LD(Language.English, 1).strPartName);
				Assert.Equal("M12", rd.pm.GetItem(0, 1, Language.English).strVal());
				Assert.NotNull(rd.gs);
				Assert.Equal(2, rd.gs.nPartCount);
				Assert.Equal(2, rd.gs.nVarCount);
				PropItem[] v1 = rd.gs.PropItemArray(1);
				// PropItemArray lists variables first, then properties, then threads; for variant
				// 1, d is 10 + 2·1 = 12.
				Assert.Equal(new[] { "d", "m", "Finish", "Thread1" }, v1.Select(p => p.strName).ToArray());
				Assert.Equal(12.0, v1[0].numVal());
				Assert.Equal("plain", v1[2].strVal());
				Assert.Equal("M12", v1[3].strVal());
			}
		}

		[Fact]
		public void BCStreamItemsPerVariantAndSeparate()
		{
			using (CompoundFile f = new CompoundFile())
			{
				BCStream bc = new BCStream();
				for (int i = 0; i < 2; i++)
				{
					// Variant i gets an inner diameter of 0.0105 + 0.002i, so variant 1 holds
					// 0.0125. The read stream reports the WASHER class and millimetres, though
					// neither was set.
					BCStream.BCItem d = new BCStream.BCItem(BC_ATTR.W_ID, i);
					d.setVal(0.0105 + 0.002 * i);
					bc.SetItem(d);
					BCStream.BCItem t = new BCStream.BCItem(BC_ATTR.W_T, i);
					t.setVal(0.002);
					bc.SetItem(t);
				}
				bc.Write(f.Path);

				BCStream rd = new BCStream();
				rd.Read(f.Path);
				Assert.Equal(BCStream.BC_CLASS.WASHER, rd.bcClass);
				Assert.Equal(2, rd.nPartCount);
				BCStream.BCItem id1 = rd.GetItem(BC_ATTR.W_ID, 1);
				Assert.Equal(0.0125, id1.numVal(), 10);
				Assert.Equal(UNIT.MM_UNIT, id1.nUnit);

				BCStream one = rd.Separate(1);
				Assert.True(one.IsSingle);
				Assert.Equal(0.0125, one.GetItem(BC_ATTR.W_ID, 0).numVal(), 10);
			}
		}

		[Fact]
		public void PipingStreamItemsPerVariantAndSeparate()
		{
			using (CompoundFile f = new CompoundFile())
			{
				PipingStream pip = new PipingStream(2);
				for (int iVar = 0; iVar < 2; iVar++)
				{
					for (int iCS = 0; iCS < 2; iCS++)
					{
						// Each of the two coordinate systems gets a CD item per variant, shown in
						// inches. Its value is 0.0254 × (iVar + 1), so variant 1 holds 0.0508.
						PipingStream.PipingItem nd = new PipingStream.PipingItem(iCS, 2, iVar);
						nd.strName = "CD";
						nd.nUnitClass = UNIT_CLASS.LENGTH;
						nd.nUnit = UNIT.INCH_UNIT;
						nd.setVal(0.0254 * (iVar + 1));
						pip.SetItem(nd);
					}
				}
				pip.Write(f.Path);

				PipingStream rd = new PipingStream();
				rd.Read(f.Path);
				Assert.Equal(2, rd.nCSCount);
				Assert.Equal(2, rd.nPartCount);
				// Coordinate system 1 is named OUTPUT_POINT_1, though the test never set a name.
				Assert.Equal("OUTPUT_POINT_1", rd.pps.CS.FindByiCS(1).strName);
				PipingStream.PipingItem cd = rd.GetItem(1, "CD", 1);
				Assert.Equal(0.0508, cd.numVal(), 10);
				Assert.Equal(UNIT.INCH_UNIT, cd.nUnit);
				Assert.Equal(2, rd.PropItemArray(1).Count(p => p != null));

				PipingStream one = rd.Separate(1);
				Assert.True(one.IsSingle);
				Assert.Equal(0.0508, one.GetItem(0, "CD", 0).numVal(), 10);

				// Cutting nCSCount to 1 keeps both variants but leaves one item per variant.
				rd.nCSCount = 1;
				Assert.Equal(1, rd.nCSCount);
				Assert.Equal(2, rd.nPartCount);
				Assert.Single(rd.PropItemArray(1).Where(p => p != null));
			}
		}
	}
}

/*
 * Tests the shared LRS singleton: lookups with their fallbacks, language symbols, form translation
 * through LangRes, localized MultiLangException messages and MSG console output. The singleton and
 * its Language outlive each test, so parallel runs are turned off and the German test sets English
 * again in a finally block.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AlleVia.Common;
using AlleVia.Common.LangResImpl;
using AlleVia.Common.Messaging;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AlleViaCommon.Tests
{
    public class LrsTests
    {
        private static LRS Lrs => Singleton<LRS>.Instance;

        /// <summary>
        /// Wraps the items in an LRS root and adds them as a provider for one namespace; providers
        /// pile up on the singleton, so each test uses its own namespace name.
        /// </summary>
        private static void Provide(string ns, string xml)
        {
            Lrs.AddProvider(new ResourceProvider(new[] { ns }, new[] { "<LRS>" + xml + "</LRS>" }));
        }

        [Fact]
        public void Lookup_GivesLoadedTranslationOrKeyDefault()
        {
            Provide("Lookup-STRINGS", "<Item><ID>Open</ID><EN>Open</EN><DE>Öffnen</DE></Item>");
            Lrs.Language = Language.German;
            try
            {
                // The item is registered under Lookup-STRINGS but found as Lookup: with German
                // active the DE text is returned, and an explicit EN gives the EN text. An unknown
                // ID gives the default, and so does the overload without a namespace. ShortCut
                // also follows German.
                Assert.Equal("Öffnen", Lrs["Lookup", "Open", "#Open"]);
                Assert.Equal("Open", Lrs["Lookup", "Open", "#Open", Language.EN]);
                Assert.Equal("#Close", Lrs["Lookup", "Close", "#Close"]);
                Assert.Equal("#Open", Lrs["Open", "#Open"]);
                Assert.Equal("STRG+S", LRS.ShortCut(Keys.Control | Keys.S));
            }
            finally { Lrs.Language = Language.English; }
        }

        [Fact]
        public void LangToSymbol_AgreesWithLanguageNumbering()
        {
            // Languages run 1 to 14 without gaps, and GetTranslations gives one entry per language
            // even for an ID no provider holds. A lowercase "cz" still gives Czech, and an unknown
            // symbol gives NONE.
            Assert.Equal(Enumerable.Range(1, 14), LRS.Languages.Select(l => (int)l));
            Assert.Equal("DE", LRS.LangToSymbol(Language.German));
            Assert.Equal("JP", LRS.LangToSymbol(Language.JP));
            Assert.Equal("PT", LRS.LangToSymbol(Language.Portuguese));
            Assert.Equal(Language.Czech, LRS.LangFromSymbol("cz"));
            Assert.Equal(Language.NONE, LRS.LangFromSymbol("XX"));
            Assert.Equal("MulLang", LRS.LangToSymbol(Language.MulLang));
            Assert.Equal(14, Lrs.GetTranslations("AnyKey").Count);
        }

        /// <summary>
        /// LangRes is set up between BeginInit and EndInit, so translation runs once at EndInit,
        /// with one option per control.
        /// </summary>
        private class FrmTest : Form
        {
            public readonly Label lblTitle = new Label { Name = "lblTitle", Text = "Title" };
            public readonly Button btnOK = new Button { Name = "btnOK", Text = "OK" };
            public readonly Label lblOther = new Label { Name = "lblOther", Text = "Other" };
            public readonly ToolTip tip = new ToolTip();

            public FrmTest(IContainer components)
            {
                Controls.AddRange(new Control[] { lblTitle, btnOK, lblOther });
                tip.SetToolTip(lblTitle, "Title tip");
                LangRes lr = new LangRes(components);
                lr.BeginInit();
                lr.Namespace = "TestForms";
                lr.ControlClass = "FrmTest";
                lr.Parent = this;
                lr.SetLRSable(this, LRSOption.Size);
                lr.SetLRSable(lblTitle, LRSOption.LRSizableAndTranslatable);
                lr.SetLRSable(btnOK, LRSOption.NoLRS);
                lr.SetLRSable(lblOther, LRSOption.NotLRSable);
                lr.SetLRSable(tip, LRSOption.Yes);
                lr.EndInit();
            }
        }

        [Fact]
        public void LangRes_EndInit_TranslatesOnlyTranslatableControls()
        {
            // Items are keyed as class name dot control name, with #ToolTip added for a tooltip.
            // Only the LRSizableAndTranslatable label and its tooltip take the new text; the NoLRS
            // and NotLRSable controls keep their own.
            Provide("TestForms",
                "<Item><ID>FrmTest.lblTitle</ID><EN>Part title</EN></Item>" +
                "<Item><ID>FrmTest.lblTitle#ToolTip</ID><EN>Part title tip</EN></Item>" +
                "<Item><ID>FrmTest.btnOK</ID><EN>Accept</EN></Item>" +
                "<Item><ID>FrmTest.lblOther</ID><EN>Changed</EN></Item>");
            using (Container components = new Container())
            using (FrmTest frm = new FrmTest(components))
            {
                Assert.Equal("Part title", frm.lblTitle.Text);
                Assert.Equal("Part title tip", frm.tip.GetToolTip(frm.lblTitle));
                Assert.Equal("OK", frm.btnOK.Text);
                Assert.Equal("Other", frm.lblOther.Text);
            }
        }

        private class PartMissingException : MultiLangException
        {
            public PartMissingException(string details) : base(details) { }
        }

        private class CatalogException : MultiLangException { }

        [Fact]
        public void MultiLangException_MessageFromExceptionsNamespace()
        {
            // The message is looked up by class name in Exceptions-STRINGS, with the details
            // appended in brackets; with no item, the message is the bare class name.
            Provide("Exceptions-STRINGS", "<Item><ID>PartMissingException</ID><EN>The part is missing.</EN></Item>");
            Assert.Equal("The part is missing. [A.par]", new PartMissingException("A.par").Message);
            Assert.Equal("CatalogException", new CatalogException().Message);
        }

        [Fact]
        public void Msg_GoesToConsoleProvider()
        {
            Provide("Msg-STRINGS", "<Item><ID>Saved</ID><EN>{0} saved.</EN></Item>");
            TextWriter old = Console.Out;
            StringWriter sw = new StringWriter();
            Console.SetOut(sw);
            try
            {
                MSG.Init("Test", MSG.StandardProviders.CONSOLE);
                // The console provider prints WARNING and the formatted text and answers Cancel;
                // Console.Out is restored before the captured text is compared.
                Assert.Equal(DialogResult.Cancel, MSG.Warning(MSG.Buttons.YES_NO, "Msg", "Saved", "A.par"));
            }
            finally { Console.SetOut(old); }
            Assert.Equal("WARNING A.par saved." + Environment.NewLine, sw.ToString());
        }
    }
}

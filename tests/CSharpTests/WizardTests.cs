using System;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using Xunit;
using ZALDETIA.AV6010.InstallApp;
using ZALDETIA.AV6010.LightCurtainInstallWizard;
using ZALDETIA.AV6010.PhotoeyeInstallWizard;
using static CSharpTests.TestTunnel;

namespace CSharpTests
{
    // The Photoeye and Light Curtain wizards on a tunnel built from a sample: entries refused or
    // taken, Finish saving the configuration locally and uploading it to the tunnel (the path of
    // File > Save Local Parameters to System).
    public class WizardTests
    {
        // Runs the wizard to its Finish on a tunnel of the sample; returns the uploaded configuration.
        static XmlElement Finish(string tunnel, int slot, Func<AV6010Install, Form> open, Action<Form, Gui.Wizard.Wizard> enter)
        {
            string local = null;
            string uploaded = ReceiveUpload(() => OnUiThread(() =>
            {
                using (AV6010Install main = new AV6010Install())
                {
                    Tunnel t = Build(main, TestTunnel.Pc(slot), Sample(tunnel));
                    try
                    {
                        Form w = open(main);
                        Gui.Wizard.Wizard wiz = ShowWizard(w);
                        enter(w, wiz);
                        Assert.True(wiz.Page.IsFinishPage);
                        wiz.Next();
                        Assert.False(t.IsTunnelParameterSaveRequired);
                        local = File.ReadAllText(t.strLocalXMLParameterFileWithPath);
                    }
                    finally { t.Shutdown(); }
                }
            }));
            Assert.Equal(local, uploaded);
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(uploaded);
            return doc.DocumentElement;
        }

        [Fact]
        public void PhotoeyeWizardRefusesBadEntriesAndFinishUploadsTheTrigger()
        {
            XmlElement cfg = Finish("ranger_tunnel", 65, main => new PhotoeyeInstallWizardForm(main), (w, wiz) =>
            {
                TextBox dist = Find<TextBox>(w, "txtPhotoeyeDist"), debounce = Find<TextBox>(w, "txtPhotoeyeDebounce");
                dist.Text = "30";
                dist.Text = "3O";  // not a number: refused, though the last good distance, 30, passes the range check
                debounce.Text = "1";
                wiz.Next();
                Assert.Equal("PEConfigureWizPg", wiz.Page.Name);
                dist.Text = "2";  // a debounce beyond the distance
                debounce.Text = "3";
                wiz.Next();
                Assert.Equal("PEConfigureWizPg", wiz.Page.Name);
                dist.Text = "30";
                debounce.Text = "1 1/4";
                Find<RadioButton>(w, "btnPEActiveHigh").Checked = true;
                wiz.Next();
            });
            Assert.Equal("1.25", cfg["System_Configuration"]["Trigger"].GetAttribute("Debounce"));
            Assert.Equal("High", cfg["System_Configuration"]["Trigger"].GetAttribute("Active"));
            Assert.Equal("30.000", cfg["Ranger_Configuration"]["Mounting_Position"]["Offsets"].GetAttribute("X"));
        }

        [Fact]
        public void LightCurtainWizardFinishUploadsTheZOffset()
        {
            XmlElement cfg = Finish("lightcurtain_tunnel", 66, main => new LightCurtainInstallWizardForm(main), (w, wiz) =>
            {
                TextBox z = Find<TextBox>(w, "txtZOffset");
                z.Text = "-2 l/2";
                wiz.Next();
                Assert.Equal("LCZOffsetWizPg", wiz.Page.Name);
                z.Text = "-2 1/2";
                wiz.Next();
            });
            Assert.Equal("-2.500", cfg["System_Configuration"]["LightCurtain"].GetAttribute("Offset"));
            Assert.Equal("6.000", cfg["System_Configuration"]["LightCurtain"].GetAttribute("Distance_from_PE"));
        }
    }
}

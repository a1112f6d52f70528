/*
 * Checks how PathSubstitutions applies the rules read from the site's ACConfig.xml, how
 * ReleaseLink reads release-link texts and rebuilds them, and how DataSubstitutionForm hands back
 * a value edited in its grid. Tests that read configuration or the admin database open a Site, so
 * the rules and database they see are that site's; the ReleaseLink tests need none.
 */
using System.Collections.Generic;
using System.IO;
using Galtarix.ASBU.Configuration;
using Galtarix.ASBU.Error;
using Galtarix.AscentCapture.AdminDataSubstitution;
using Galtarix.IKdoLib;
using Xunit;

namespace CaptureAdministration.Tests
{
    /// <summary>
    /// The substitution rules kept in ACConfig, the release-link texts and the review grid's rows.
    /// </summary>
    public class DataSubstitutionTests
    {
        /// <summary>
        /// Three rules: an exact path in lower case, a regex anchored at the start that rewrites a
        /// server prefix, and an exact path with an empty New.
        /// </summary>
        private const string cm_strRules = @"<ACConfig><AdminDataSubstitution>
            <Replace Old='c:\old' New='D:\New'/>
            <Replace Old='^\\\\srv1\\' New='\\srv2\' UseRegex='1'/>
            <Replace Old='C:\Empty' New=''/>
            </AdminDataSubstitution></ACConfig>";

        [Fact]
        public void ExactRulesIgnoreCaseAndComeBeforeRegexRules()
        {
            using (Site oSite = new Site())
            {
                // The rules are written before PathSubstitutions is created.
                oSite.WriteConfig(cm_strRules);
                PathSubstitutions oRules = new PathSubstitutions();

                Assert.True(oRules.HasSubstitution());
                // "C:\OLD" matches the rule "c:\old" despite the different case, and New is
                // returned as written.
                Assert.Equal(@"D:\New", oRules.Substitution(@"C:\OLD", "default"));
                // Worked: the regex matches the leading "\\srv1\" of "\\srv1\share\x", which is
                // replaced by "\\srv2\", giving "\\srv2\share\x".
                Assert.Equal(@"\\srv2\share\x", oRules.Substitution(@"\\srv1\share\x", "default"));
                // A rule with an empty New gives back the default, as a path with no rule does.
                Assert.Equal("default", oRules.Substitution(@"C:\Empty", "default"));
                Assert.Equal("default", oRules.Substitution(@"C:\Other", "default"));
            }
        }

        [Fact]
        public void XmlSubstitutionRewritesOnlyConnectionAndWorkgroupAttributes()
        {
            using (Site oSite = new Site())
            {
                oSite.WriteConfig(cm_strRules);

                // All three attributes hold a path the first rule matches.
                string strXml = new PathSubstitutions().XmlSubstitution(@"<Database Connection='C:\OLD' Workgroup='c:\old' Table='C:\OLD'/>");

                // A rewritten attribute comes back in double quotes.
                Assert.Contains(@"Connection=""D:\New""", strXml);
                Assert.Contains(@"Workgroup=""D:\New""", strXml);
                // Table is left as it was even though its value matches.
                Assert.Contains(@"Table=""C:\OLD""", strXml);
            }
        }

        [Fact]
        public void AFailedSubstitutionIsRolledBackAndPassedOn()
        {
            using (Site oSite = new Site())
            {
                AdminHost.Program.OpenSession(true);
                // The first rule is valid, while the second points at a folder under the test's
                // own folder that is never created.
                oSite.WriteConfig(@"<ACConfig><AdminDataSubstitution><Replace Old='C:\Capture\Images\Invoices' New='E:\Images\Invoices'/>
                    <Replace Old='C:\Capture\Backup' New='" + oSite.File("Missing") + "'/></AdminDataSubstitution></ACConfig>");
                KdoDatabase oDatabase = new KdoDatabase();
                // The site's admin database is opened directly to be passed to the substitution.
                oDatabase.Open(Path.Combine(AscentInfo.ServerPath, "AdminDB.sqlite"));

                // The backup folder, a path property, names a folder that does not exist.
                Assert.Throws<DorvolinException>(() => new PathSubstitutions { ValidatePath = true }.DoSubstitutionsEx(oDatabase, new[] { 1 }, 1, false));
                // After the throw, Invoices still has its first image folder, so the first rule's
                // change was rolled back.
                Assert.Equal(new[] { @"C:\Capture\Images\Invoices" }, oSite.Values("SELECT ImageDir AS V FROM BatchDef WHERE Name = @p0", "Invoices"));
            }
        }

        [Theory]
        [InlineData("{@Amount}", ReleaseLink.SourceTypeEnum.DORVOLIN_REL_INDEXFIELD, "Amount")]
        [InlineData("{$Batch Name}", ReleaseLink.SourceTypeEnum.DORVOLIN_REL_BATCHFIELD, "Batch Name")]
        [InlineData("{Date}", ReleaseLink.SourceTypeEnum.DORVOLIN_REL_VARIABLE, "Date")]
        [InlineData(@"C:\Release", ReleaseLink.SourceTypeEnum.DORVOLIN_REL_TEXTCONSTANT, @"C:\Release")]
        public void ReleaseLinkTextRoundTrips(string strText, ReleaseLink.SourceTypeEnum eType, string strSource)
        {
            // The prefix decides the type: "{@" gives an index field, "{$" a batch field, any
            // other braces a variable, and text without braces a constant.
            ReleaseLink oLink = new ReleaseLink(strText);

            Assert.Equal(eType, oLink.SourceType);
            Assert.Equal(strSource, oLink.SourceName);
            // GetDisplayedText rebuilds exactly the text the link was made from.
            Assert.Equal(strText, oLink.GetDisplayedText());
        }

        [Fact]
        public void StorageFolderLinkReadsItsTypeAndIndex()
        {
            // Worked: "PDF Storage Folder#2#3" gives storage type PDF and Index 2, the first
            // number after "#".
            ReleaseLink oLink = new ReleaseLink("Out", 1, "PDF Storage Folder#2#3");

            Assert.Equal(ReleaseLink.StorageFolderType.PDF, oLink.StorageFolder);
            Assert.Equal(2, oLink.Index);
            // Text that is not a storage folder reads as UNKOWN.
            Assert.Equal(ReleaseLink.StorageFolderType.UNKOWN, new ReleaseLink("INV", 1, "Document Prefix").StorageFolder);
        }

        [Fact]
        public void ReviewGridSavesANewValueForAPaddedCurrentValue()
        {
            using (new Site())
            using (DataSubstitutionForm oForm = new DataSubstitutionForm())
            {
                // Both the key and the current value carry a leading and a trailing space.
                Dictionary<string, SubstitutionItem> oItems = new Dictionary<string, SubstitutionItem>
                {
                    { @" C:\Padded ", new SubstitutionItem { m_strCurrentItem = @" C:\Padded ", m_strNewItem = "", m_oDescriptionColl = new List<SubstitutionDescription>() } }
                };
                oForm.SetData(ref oItems);
                // The new value is typed into column 1 of the grid, as a user would enter it.
                oForm.Get<System.Windows.Forms.DataGridView>("dataGridViewListPaths").Rows[0].Cells[1].Value = @"D:\Padded";

                // GetData returns only the one changed item, carrying the value from the grid.
                SubstitutionItem oChange = Assert.Single(oForm.GetData());
                Assert.Equal(@"D:\Padded", oChange.m_strNewItem);
            }
        }
    }
}

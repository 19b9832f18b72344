/*
 * Provides one XML document to the current server's Xds.ashx endpoint through ProvideAndRegister
 * with an XSLT template, as the power user. It then retrieves the document by patient id with
 * QueryRetrieve into another folder. The checks confirm that the provided document was archived,
 * that one document came back, and that it came back renamed and wrapped by the template.
 */
using System.IO;
using Atlas.IHE.XDSTransfer.Entity;
using Atlas.IHE.XDSTransfer.PnR;
using Atlas.IHE.XDSTransfer.Retrieve;
using Xunit;

namespace NorteTor.Tests
{
    [Collection("servers")]
    public class XdsTests
    {
        private readonly ServerFixture servers;

        public XdsTests(ServerFixture servers)
        {
            this.servers = servers;
        }

        [Fact]
        public void ADocumentIsProvidedThroughItsTemplateAndRetrievedBack()
        {
            // The same host and port serve XDS; only the endpoint file name changes.
            string xdsUrl = servers.Current.Url.Replace("FileTransfer.asmx", "Xds.ashx");
            string folder = TestFiles.NewFolder(), pulled = TestFiles.NewFolder();
            string document = Path.Combine(folder, "report.xml"), template = Path.Combine(folder, "template.xslt");
            File.WriteAllText(document, "<report patient=\"P-17\">ok</report>");
            // The template copies the whole input inside a Document element, which the last assert
            // looks for.
            File.WriteAllText(template, "<xsl:stylesheet version=\"1.0\" xmlns:xsl=\"http://www.w3.org/1999/XSL/Transform\"><xsl:template match=\"/\"><Document><xsl:copy-of select=\".\" /></Document></xsl:template></xsl:stylesheet>");

            ProvideAndRegister.ProvideAndRegisterDocument(new ProvideAndRegisterEntity
            {
                UserName = "acpower", Password = "acpower1", ProvideAndRegisterUrl = xdsUrl, XdsTemplate = template, DocRepository = "XDS",
                DocFilePath = document, DocArchiveDirectory = Path.Combine(folder, "Archive"), ArchiveMode = 1, HoldDownLoop = 1, NoProxy = true,
            });
            // ArchiveMode 1 moves the provided document into the Archive folder.
            Assert.True(File.Exists(Path.Combine(folder, "Archive", "report.xml")));

            int count = 0;
            // count is passed by ref and receives the number of retrieved documents, expected to
            // be one.
            QueryRetrieve.RetrieveDocument(new RetrieveDocumentEntity
            {
                UserName = "acpower", Password = "acpower1", RegistryStoredQueryUrl = xdsUrl, RetrieveDocumentSetUrl = xdsUrl, RemotePullFolder = "XDS",
                PatientId = "P-17", SearchPattern = "*.xml", DocFileDirectory = pulled, TempExtension = ".creating", MatchPattern = "\\.xml$", RenamePattern = ".cda", NoProxy = true,
            }, ref count);
            Assert.Equal(1, count);
            // MatchPattern \.xml$ with RenamePattern .cda turns report.xml into report.cda in the
            // pull folder.
            Assert.Contains("<Document><report patient=\"P-17\">ok</report></Document>", File.ReadAllText(Path.Combine(pulled, "report.cda")));
        }
    }
}

/*
 * Checks the XML helpers on temp files. Control characters are stripped from text, and the
 * encoding is read from the declaration or, when there is none, from the file's content or a UTF-8
 * default.
 */
using System.IO;
using System.Text;
using TorriRix;
using Xunit;

public class XmlTests
{
    [Fact]
    public void RemoveInvalidXmlChars_DropsControlCharacters()
    {
        Assert.Equal("ab", XML.RemoveInvalidXmlChars("a\u0001b\u0000"));
    }

    [Fact]
    public void GetXmlEncoding_ReadsTheDeclaration()
    {
        var file = Path.GetTempFileName();
        File.WriteAllText(file, "<?xml version=\"1.0\" encoding=\"windows-1252\"?>\n<a/>");
        Assert.Equal(1252, XML.GetXmlEncoding(file).CodePage);
    }

    [Fact]
    public void GetXmlEncoding_WithoutEncodingAttribute_FallsBackToTheDetector()
    {
        var file = Path.GetTempFileName();
        // The byte order mark is written first. AppendAllText then adds UTF-8 text without a
        // second mark, so the detector has both the mark and the text to go on.
        File.WriteAllBytes(file, Encoding.UTF8.GetPreamble());
        File.AppendAllText(file, "<?xml version=\"1.0\"?>\n<a>città àèìòù</a>");
        Assert.Equal(Encoding.UTF8.WebName, XML.GetXmlEncoding(file).WebName);
    }

    [Fact]
    public void GetXmlEncoding2_FindsAttributeOrDefaultsToUtf8()
    {
        var file = Path.GetTempFileName();
        File.WriteAllText(file, "<?xml version=\"1.0\" encoding=\"utf-16\"?><a/>");
        Assert.Equal(Encoding.Unicode.WebName, XML.GetXmlEncoding2(file).WebName);
        File.WriteAllText(file, "<a/>");
        // The check is for the same instance, not only an equal encoding.
        Assert.Same(Encoding.UTF8, XML.GetXmlEncoding2(file));
    }
}

using System.Text;
using UtfUnknown;

namespace TorriRix
{
    /// <summary>
    /// Detects the encoding of a text file; the detection itself is done by the UTF.Unknown package.
    /// Returns null when no encoding can be detected.
    /// </summary>
    public static class TextFileEncodingDetector
    {
        public static Encoding DetectTextFileEncoding(string fileName)
        {
            var result = CharsetDetector.DetectFromFile(fileName);
            return result.Detected?.Encoding;
        }
    }
}

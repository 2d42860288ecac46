/*
 * Helpers for reading XML text files: one removes characters that XML cannot hold, and two
 * separate methods work out which text encoding a file uses. GetXmlEncoding reads the encoding
 * from the declaration on the file's first line and falls back to content detection.
 * GetXmlEncoding2 searches the first 1024 decoded characters for an encoding attribute and falls
 * back to UTF-8.
 */
using System;
using System.Linq;
using System.Text;
using System.IO;
using System.Xml.Linq;

namespace TorriRix
{
    public static class XML
    {
        public static string RemoveInvalidXmlChars(string text)
        {
            // Each char is tested on its own and kept only if IsXmlChar accepts it; a null text
            // throws from Where.
            return new string(text.Where(ch => System.Xml.XmlConvert.IsXmlChar(ch)).ToArray());

        }
        public static Encoding GetXmlEncoding(string YourFileName)
        {
            // Appending an empty root element lets a first line that holds only the declaration
            // parse as a whole document.
            var xmlDoc = XDocument.Parse(File.ReadLines(YourFileName).First() + "<Root></Root>");
            var xmlEncoding = xmlDoc.Declaration.Encoding ?? "";

            
            if (xmlEncoding == "")
            {
                //Ανίχνευση κωδικοποίησης αρχείου 
                Encoding xmlEncodingDet = TextFileEncodingDetector.DetectTextFileEncoding(YourFileName);
                if (xmlEncodingDet != null)
                {
                    return xmlEncodingDet;
                }
                else
                {
                    // Code page 0 gives the system's default encoding.
                    return Encoding.GetEncoding(0);
                }
            }
            else
            {
                return Encoding.GetEncoding(xmlEncoding);
            }
        }


        public static Encoding GetXmlEncoding2(string filePath)
        {
            using (FileStream fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read))
            using (StreamReader reader = new StreamReader(fileStream, Encoding.Default, true))
            {
                // Διαβάστε μερικούς πρώτους χαρακτήρες του αρχείου για να κατανοήσετε την κωδικοποίηση
                char[] buffer = new char[1024];
                // Read may return fewer than 1024 chars; the unfilled slots stay '\0' and do not
                // match the search.
                reader.Read(buffer, 0, buffer.Length);
                string fileContent = new string(buffer);

                // Αναζητήστε την κωδικοποίηση με βάση το XML header
                int encodingStart = fileContent.IndexOf("encoding=\"", StringComparison.OrdinalIgnoreCase);
                if (encodingStart >= 0)
                {
                    encodingStart += "encoding=\"".Length;
                    int encodingEnd = fileContent.IndexOf("\"", encodingStart);
                    string encodingName = fileContent.Substring(encodingStart, encodingEnd - encodingStart);
                    // The name runs from just after encoding=" to the next quote, so
                    // encoding="ISO-8859-7" yields ISO-8859-7.
                    return Encoding.GetEncoding(encodingName);
                }
            }

            return Encoding.UTF8; // Συμβατική τιμή αν δεν βρεθεί κωδικοποίηση
        }



    }
}

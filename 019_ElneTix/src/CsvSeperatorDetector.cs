/*
 * Guesses the field separator of a delimited text file by reading its first rows one character at
 * a time. It counts ';', '|', tab and ',' outside quoted fields, skips text after '#', and returns
 * the average row length through a ref argument. DetectSeparator opens the file in shared mode and
 * passes a reader to DetectSeparatorCode with a 50-row limit. The most frequent candidate wins
 * only if the first non-blank row contains it. Otherwise the next most frequent is tried, and '\0'
 * comes back when none qualifies.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;

namespace ElneTix
{
    public static class CsvSeperatorDetector
    {

        /// <summary>
        /// The ',' default is always overwritten by DetectSeparatorCode's result, which can be
        /// '\0'. Disposing the StreamReader also closes the FileStream. avaregeLineLength keeps the
        /// caller's value when no row was counted.
        /// </summary>
        public static char DetectSeparator(string csvFilePath,ref int avaregeLineLength)
        {
            // Default value
            char chrSeparator = ',';

            var fs = new System.IO.FileStream(csvFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite); //30-12-2022-22-49.csv è condiviso, dava errori in lettura
            using (StreamReader reader = new StreamReader(fs))
            {
                chrSeparator = DetectSeparatorCode(reader, 50,ref avaregeLineLength); //use only the first 50 rows of the file
            }

            return chrSeparator;
        }

        /// <summary>
        /// rowCount caps the number of rows scanned. A row ends at a newline that is outside a
        /// quoted field.
        /// </summary>
        public static char DetectSeparatorCode(TextReader reader, int rowCount, ref int avaregeLineLength)
        {
            int HashChar = 35; // #
            // Hit counts per candidate; these drive the final choice.
            Dictionary<char, int> separators = new Dictionary<char, int>
            {
                { ';', 0 },
                { '|', 0 },
                { '\t', 0 },
                { ',', 0 },
            };

            char maxSeparator = '\0';
            int line = 0;
            int read;
            int linecount = 0;
            bool incomment = false;
            // justread is true at the start of a row and right after a separator, the only places
            // where a quote opens a quoted field.
            bool justread = true;
            // Rows keeps the text of each counted row so that the first non-blank one can confirm
            // the winning separator.
            StringBuilder[] Rows = new StringBuilder[0];
            Array.Resize(ref Rows, rowCount);
            for (int rr = 0; rr < Rows.Count(); rr++)
            {
                Rows[rr] = new StringBuilder();

            }

            while (line < rowCount)
            {
                read = reader.Read(); //read char by char
                // A '#' read anywhere drops the rest of that line, up to and including its
                // newline. Those characters are neither stored nor counted, and line does not
                // advance.
                if (read == HashChar)//commento trovato, salto fino al fine riga
                {
                    do
                    {
                        read = reader.Read();
                        if (read == -1)
                        {
                            break;
                        }
                    } while (read != '\n');
                }
                else
                {
                    Rows[line].Append((char)read);
                    // linecount counts every stored character, newlines and quotes included, so
                    // the average is in characters per row.
                    linecount++;
                    if (read == -1)
                    { //eof detected
                        // The loop ends with line = the rows read, the divisor for the average
                        // length.
                        break;
                    }

                    if (read == '\n')
                    {
                        // A newline inside quotes belongs to the field, so the row counter stays
                        // put.
                        if (incomment)
                        {
                            justread = false;
                            continue;
                        }
                        else
                        {
                            line++;
                            justread = true;
                            continue;
                        }
                    }

                    // Example: in the row "a,b";c the comma lies inside quotes and is ignored, and
                    // ';' is counted once.
                    if (read == '\"')
                    {
                        if (incomment)
                        {
                            // A doubled quote inside a quoted field is an escaped quote; its
                            // second half is consumed so it does not close the field.
                            if (reader.Peek() != '\"')
                            {
                                incomment = false;
                            }
                            else
                            {
                                reader.Read();
                            }
                        }
                        else
                        {
                            // A quote in the middle of a field is treated as a literal and opens
                            // nothing.
                            if (justread)
                            {
                                incomment = true;
                            }
                        }
                        justread = false;
                        continue;
                    }

                    if (!incomment)
                    {
                        bool exitloop = false;
                        foreach (KeyValuePair<char, int> separator in separators)
                        {
                            if (separator.Key == read)
                            {
                                separators[separator.Key] = separator.Value + 1;
                                justread = true;
                                exitloop = true;
                                break;
                            }
                        }
                        if (exitloop)
                        {
                            continue;
                        }
                    }
                }
                // Any other character means the next quote is no longer at a field start.
                if (justread)
                {
                    justread = false;
                }
            }
            if ((linecount > 0) && (line > 0))
            {
                // Integer division, e.g. 1000 stored characters over 50 rows gives 20.
                avaregeLineLength = linecount / line;
            }

            string testline = "";
            // The first row that is not blank becomes the check line.
            foreach (StringBuilder row in Rows)
            {
                if (row.ToString().Trim() != "")
                {
                    testline = row.ToString();
                    break;
                }
            }

            do
            {
                int maxCount = 0;
                maxSeparator = '\0';
                foreach (KeyValuePair<char, int> separator in separators)
                {
                    // The comparison is strict, so on a tie the candidate met first in enumeration
                    // is kept.
                    if (separator.Value > maxCount)
                    {
                        maxCount = separator.Value;
                        maxSeparator = separator.Key;
                    }
                }

                // Example: counts ';'=100 and ','=20 with a first row "a,b,c". ';' is missing from
                // that row, so it is removed and ',' is chosen on the next pass. A top count of 0
                // ends the search with '\0'.
                if (maxCount == 0 || testline.Contains(maxSeparator))
                {
                    break;
                }

                separators.Remove(maxSeparator);
                maxSeparator = '\0';

            } while (separators.Count != 0);

            return maxSeparator;
        }
    }
}

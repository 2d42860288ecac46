/*
 * Returns the dictionary's translation for an id, or the id itself when the dictionary holds no
 * entry for it.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace ValnoTix
{
    public static class Menu
    {
        public static string TranslatedString(string id, Dictionary<string, string> translatedstring)
        {
            if (translatedstring.ContainsKey(id) == true)
            { return (translatedstring[id]); }
            else
            { return (id); }
        }
    }
}

/*
 * Resolves display text: a string starting with '$' has that marker removed and the rest looked up
 * through the given translator; null, empty or unmarked strings come back unchanged.
 */
using System.Collections.Generic;

namespace Language
{
    public class Translator
    {
        /// <summary>
        /// Translates a string without % identifier.
        /// </summary>
        public static string Translate(JALDETO.GUI.CJaldetoPrivateGUITranslator a_translator, string a_strid)
        {
            if (a_strid != null)
            {
                if (a_strid.Length > 0)
                {
                    if (a_strid[0] == '$')
                    {
                        // For example, "$Title" becomes the key "Title" before GetEntry is called.
                        a_strid = a_strid.Remove(0, 1);
                        a_strid = a_translator.GetEntry(a_strid);
                    }
                }
            }
            return a_strid;
        }
    }
}

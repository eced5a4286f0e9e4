/*
 * Handles two command-line switches: /file prints each token of the file with its line number and
 * token type, and /code prints the code's check digit over the base 10 characters. Either switch,
 * both or neither may be given.
 */
namespace Talmezo.Common.Example
{
    using System;
    using System.IO;

    /// <summary>
    /// Prints the tokens of a file (/file:PATH) and the base 10 check digit of a code (/code:TEXT).
    /// </summary>
    internal static class Program
    {
        private static void Main(string[] args)
        {
            CmdLineDictionary switches = new CmdLineDictionary(args);
            // An empty value is treated as the switch being absent.
            if (switches["file"] != "")
            {
                using (StreamReader reader = new StreamReader(switches["file"]))
                {
                    StreamTokenizer tokenizer = new StreamTokenizer(reader);
                    bool more;
                    // The loop prints after each read, so the token from the final read, the one
                    // that returns false, is printed too.
                    do
                    {
                        more = tokenizer.ReadNextToken();
                        // Carriage returns and line feeds are shown escaped, so each token stays
                        // on one output line.
                        Console.WriteLine("line {0}: {1} '{2}'", tokenizer.CurrentSourceLineNumber,
                                          tokenizer.CurrentTokenType, tokenizer.CurrentToken.Replace("\r", "\\r").Replace("\n", "\\n"));
                    }
                    while (more);
                }
            }
            if (switches["code"] != "")
            {
                string code = switches["code"];
                Console.WriteLine("{0} check digit {1}", code, ModuloCheckDigit.GetCheckDigit(code, ModuloCheckDigit.Base10Characters));
            }
        }
    }
}

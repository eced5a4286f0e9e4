namespace Talmezo.Common
{
    using System;
    using System.IO;
    using System.Collections.Generic;

    /// <summary>
    /// Splits a text stream into separator, line comment, keyword, operator and identifier tokens.
    /// A token matched at the end of the buffer can hold the text before it as the current token
    /// and keep the symbol as a pending next token.
    /// </summary>
    public class StreamTokenizer
    {
        #region - Constructors -

        /// <summary>
        /// Initializes a new instance of the <see cref="StreamTokenizer"/> class.
        /// </summary>
        /// <param name="inputReader">The input reader.</param>
        public StreamTokenizer(TextReader inputReader)
        {
            this.inputReader = inputReader;
            this.separators = new string[] {" ", "\r", "\n", "\t"};
            this.lineComments = new string[] { "//" };
            this.keyWords = new string[] { };
            this.operators = new string[] {"{", "}", "(", ")", "+", "-", "*"};
        }
        #endregion

        #region - Fields -
        private TextReader inputReader;
        private string[] separators;
        private string[] lineComments;
        private string[] keyWords;
        private string[] operators;
        private string currentToken = "";
        private string nextToken = "";
        private string injectCharacters = "";
        private bool endOfReader = false;
        private TokenType currentTokenType = TokenType.None;
        private TokenType nextTokenType = TokenType.None;
        private int currentSourceLineNumber = 1;
        private int currentSourceCharacterPosition = 1;

        /// <summary>
        /// The Token Type
        /// </summary>
        public enum TokenType
        {
            None = 0, 
            Separator = 1,
            LineComment = 2,
            Keyword = 3,
            Identifier = 4, 
            Operator = 5
        } 
        #endregion

        #region - Methods -
        /// <summary>
        /// Reads the next char.
        /// </summary>
        private int ReadNextChar()
        {
            // Pushed-back characters are served one at a time before the reader is read again.
            if (string.IsNullOrEmpty(injectCharacters))
            {
                return inputReader.Read();
            }
            else
            {
                int nextChar = injectCharacters[0];
                if (injectCharacters.Length > 1)
                {
                    injectCharacters = injectCharacters.Substring(1);
                }
                else
                {
                    injectCharacters = "";
                }
                return nextChar;
            }
        }

        /// <summary>
        /// Reads the next token.
        /// </summary>
        public bool ReadNextToken()
        {
            int nextChar;

            // Position bookkeeping is done for the token returned on the previous call. Only a
            // lone "\n" token starts a new line, and any other token advances the column by its
            // length.
            if (currentToken == "\n")
            {
                currentSourceCharacterPosition = 1;
                currentSourceLineNumber++;
            }
            else
            {
                currentSourceCharacterPosition += currentToken.Length;
            }
            // A symbol split off on the previous call is returned now without reading any more
            // input.
            if (nextTokenType != TokenType.None)
            {
                // Use the "Next" token.
                currentToken = nextToken;
                currentTokenType = nextTokenType;
                nextToken = "";
                nextTokenType = TokenType.None;
            }
            else
            {
                // Read a new "current" token.
                currentTokenType = TokenType.None;
                nextTokenType = TokenType.None;
                nextToken = "";
                // Characters accumulate until the buffer ends with a known symbol. Whatever comes
                // before the symbol becomes an identifier, so "abc+" yields "abc" now and "+" on
                // the next call.
                while ((nextChar = ReadNextChar()) != -1)
                {
                    nextToken = nextToken + ((char)nextChar);
                    // Separators are tested before keywords and operators, so a sequence present
                    // in more than one list is classed as a separator.
                    if (TestForSymbol(separators, TokenType.Separator) ||
                        TestForSymbol(keyWords, TokenType.Keyword) ||
                        TestForSymbol(operators, TokenType.Operator))
                    {
                        break;
                    }
                    foreach (String symbol in lineComments)
                    {
                        if (nextToken.EndsWith(symbol))
                        {
                            if (nextToken == symbol)
                            {
                                // Current == Comment; Next == next line.
                                currentToken = nextToken + inputReader.ReadLine();
                                // ReadLine consumes the line break, so "\r\n" is pushed back for
                                // ReadNextChar to return. This lets the break still come out as
                                // separator tokens and keeps the line count moving.
                                injectCharacters += "\r\n";
                                currentTokenType = TokenType.LineComment;
                                nextToken = "";
                                nextTokenType = TokenType.None;
                                break;
                            }
                            else
                            {
                                // Current = Identifier; Next == Comment; Next == next line.
                                currentToken = nextToken.Substring(0, nextToken.Length - symbol.Length);
                                currentTokenType = TokenType.Identifier;
                                nextToken = nextToken.Substring(nextToken.Length - symbol.Length)
                                            + inputReader.ReadLine();
                                injectCharacters += "\r\n";
                                nextTokenType = TokenType.LineComment;
                                break;
                            }
                        }
                    }
                    if (currentTokenType != TokenType.None)
                    {
                        break;
                    }
                }
                // This is set only when input is actually read. A call that serves a pending next
                // token leaves the previous value in place.
                endOfReader = (nextChar == -1);
            }
            // When input ends without a match, the leftover buffer becomes an identifier. At end
            // of input this can be an empty string.
            if (currentTokenType == TokenType.None)
            {
                currentToken = nextToken;
                currentTokenType = TokenType.Identifier;
                nextToken = "";
                nextTokenType = TokenType.None;
            }
            // Returns false on the call that reaches the end of input, even when that call also
            // produced a final identifier.
            return !endOfReader;
        }

        /// <summary>
        /// Tests for symbol.
        /// </summary>
        /// <param name="symbols">The symbols.</param>
        /// <param name="tokenType">Type of the token.</param>
        private bool TestForSymbol(String[] symbols, TokenType tokenType)
        {
            bool symbolFound = false;

            // Every symbol is checked with no early exit, so if several symbols match, the last
            // matching symbol in the array decides the split.
            foreach (string symbol in symbols)
                if (nextToken.EndsWith(symbol))
                {
                    if (nextToken == symbol)
                    {
                        // Current == Symbol; Next == empty.
                        currentToken = nextToken;
                        currentTokenType = tokenType;
                        nextToken = "";
                        nextTokenType = TokenType.None;
                    }
                    else
                    {
                        // Current == Identifier; Next == Symbol.
                        currentToken = nextToken.Substring(0, nextToken.Length - symbol.Length);
                        currentTokenType = TokenType.Identifier;
                        nextToken = nextToken.Substring(nextToken.Length - symbol.Length);
                        nextTokenType = tokenType;
                    }
                    symbolFound = true;
                }
            return symbolFound;
        } 
        #endregion

        #region - Properties -
        /// <summary>
        /// Gets the current token.
        /// </summary>
        /// <value>The current token.</value>
        public String CurrentToken
        {
            get { return currentToken; }
        }

        /// <summary>
        /// Gets the type of the current token.
        /// </summary>
        /// <value>The type of the current token.</value>
        public TokenType CurrentTokenType
        {
            get { return currentTokenType; }
        }

        /// <summary>
        /// Gets a value indicating whether [end of reader].
        /// </summary>
        /// <value><c>true</c> if [end of reader]; otherwise, <c>false</c>.</value>
        public bool EndOfReader
        {
            get { return endOfReader; }
        }

        /// <summary>
        /// Gets or sets the separator sequences.
        /// </summary>
        /// <value>The separator sequences.</value>
        public String[] SeparatorSequences
        {
            get { return separators; }
            set { separators = value; }
        }

        /// <summary>
        /// Gets or sets the keyword sequences.
        /// </summary>
        /// <value>The keyword sequences.</value>
        public String[] KeywordSequences
        {
            get { return keyWords; }
            set { keyWords = value; }
        }

        /// <summary>
        /// Gets or sets the line comment sequences.
        /// </summary>
        /// <value>The line comment sequences.</value>
        public String[] LineCommentSequences
        {
            get { return lineComments; }
            set { lineComments = value; }
        }

        /// <summary>
        /// Gets or sets the operator sequences.
        /// </summary>
        /// <value>The operator sequences.</value>
        public String[] OperatorSequences
        {
            get { return operators; }
            set { operators = value; }
        }

        /// <summary>
        /// Gets the current source line number.
        /// </summary>
        /// <value>The current source line number.</value>
        public int CurrentSourceLineNumber
        {
            get { return currentSourceLineNumber; }
        }

        /// <summary>
        /// Gets the current source character position.
        /// </summary>
        /// <value>The current source character position.</value>
        public int CurrentSourceCharacterPosition
        {
            get { return currentSourceCharacterPosition; }
        }
        #endregion
    }

    /// <summary>
    /// Only arguments that start with "/" are kept. "/key:value" splits at the first colon, and
    /// "/key" maps to null.
    /// </summary>
    [Serializable()]
    public class CmdLineDictionary : Dictionary<String, String>
    {
        #region - Constructors -

        /// <summary>
        /// Initializes a new instance of the <see cref="CmdLineDictionary"/> class.
        /// </summary>
        /// <param name="args">The args.</param>
        public CmdLineDictionary(String[] args)
        {
            Int32 colonPosition;
            String key;
            String value;

            foreach (String s in args)
            {
                if (s.StartsWith("/"))
                {
                    if ((colonPosition = s.IndexOf(":")) != -1)
                    {
                        key = s.Substring(1, colonPosition - 1);
                        value = s.Substring(colonPosition + 1);
                    }
                    else
                    {
                        key = s.Substring(1);
                        value = null;
                    }
                    // When a key repeats, the first occurrence wins. Key comparison uses the
                    // default string comparer, so it is case-sensitive.
                    if (!ContainsKey(key))
                    {
                        Add(key, value);
                    }
                }
            }
        }
        #endregion

        #region - Overridden this[key] -
        /// <summary>
        /// Gets the key value which returns an empty string rather than NULL for undefined values.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns>an empty string if the key is not found; else, its corresponding value</returns>
        public new String this[String key]
        {
            // A missing key returns "". A switch given without a value also returns "", because
            // its stored null falls through the conversion to string.
            get { return this[key, string.Empty]; }
        }
        #endregion

        /// <summary>
        /// Gets the corresponding value in the dictionary of parms for a given key, returning a default value if none is found.
        /// </summary>
        /// <param name="key">Key looking for.</param>
        /// <param name="defaultValue">Value to retun if no value found for the specified key.</param>
        /// <returns>The value found for a given key, or, if not found, the default value.</returns>
        public String this[String key, string defaultValue]
        {
            get
            {
                if (this.ContainsKey(key))
                {
                    return base[key];
                }
                else
                {
                    return defaultValue;
                }
            }
        }
    }
}

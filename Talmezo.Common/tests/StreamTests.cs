/*
 * Covers several Talmezo.Common helpers: CompressedStream over a pipe and under concurrent
 * flushing, StreamTokenizer token kinds and positions, CmdLineDictionary switches, FormatHelper
 * byte lists and ModuloCheckDigit round trips. ReadAll loops on Read because a stream, especially
 * one backed by a pipe, may return fewer bytes than asked for in one call.
 */
namespace Talmezo.Common.Tests
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.IO.Pipes;
    using System.Text;
    using System.Threading;
    using Xunit;

    public class StreamTests
    {
        [Fact]
        public void CompressedStreamReadsBackFlushedBlocksThroughASecondStream()
        {
            // A pipe carries the blocks as a connection would: each is read as it arrives.
            using (AnonymousPipeServerStream server = new AnonymousPipeServerStream(PipeDirection.Out))
            using (AnonymousPipeClientStream client = new AnonymousPipeClientStream(PipeDirection.In, server.ClientSafePipeHandle))
            {
                CompressedStream writer = new CompressedStream(server, true);
                CompressedStream reader = new CompressedStream(client, true);
                byte[] first = Encoding.ASCII.GetBytes("first block, first block, first block");
                byte[] second = Encoding.ASCII.GetBytes("second");
                writer.Write(first, 0, first.Length);
                writer.Flush();
                // ReadAll insists on the whole block, so the bytes flushed by the writer must have
                // come through the pipe before this point.
                Assert.Equal(first, ReadAll(reader, first.Length));

                writer.Write(second, 0, second.Length);
                writer.Flush();
                // ResetReader is called after the second block is flushed and before it is read;
                // the test depends on this order.
                reader.ResetReader();
                Assert.Equal(second, ReadAll(reader, second.Length));
                // Over a pipe the stream has no length to give, so Length throws
                // NotSupportedException.
                Assert.Throws<NotSupportedException>(() => reader.Length);
            }
        }

        [Fact]
        public void CompressedStreamTakesWritesWhileAnotherThreadFlushes()
        {
            // The writer thread and the main thread share this one stream. An exception on the
            // writer thread would not fail the test by itself, so it is kept in failure and
            // asserted afterwards.
            CompressedStream stream = new CompressedStream(new MemoryStream(), false);
            Exception failure = null;
            Thread writer = new Thread(() =>
            {
                try
                {
                    for (int i = 0; i < 200000; i++)
                    {
                        stream.WriteByte(1);
                    }
                }
                catch (Exception ex)
                {
                    failure = ex;
                }
            });
            writer.Start();
            // Flush runs over and over for as long as the writer lives, so flushing overlaps the
            // whole run of 200000 single-byte writes.
            while (writer.IsAlive)
            {
                stream.Flush();
            }
            Assert.Null(failure);
        }

        private static byte[] ReadAll(Stream stream, int count)
        {
            byte[] buffer = new byte[count];
            int read = 0, n;
            // The loop stops early if Read returns 0 at end of stream, and the assertion below
            // then reports the short count.
            while (read < count && (n = stream.Read(buffer, read, count - read)) > 0)
            {
                read += n;
            }
            Assert.Equal(count, read);
            return buffer;
        }

        [Fact]
        public void StreamTokenizerSplitsTokensAndCountsLines()
        {
            // Positions are counted per line and start at 1, so "ab" is at 1,1, "+" at 1,3 and "c"
            // at 1,4.
            StreamTokenizer tokenizer = new StreamTokenizer(new StringReader("ab+c // note\nif x\n"));
            tokenizer.KeywordSequences = new string[] { "if" };
            List<string> tokens = new List<string>();
            bool more;
            do
            {
                more = tokenizer.ReadNextToken();
                tokens.Add(tokenizer.CurrentTokenType + ":" + tokenizer.CurrentToken.Replace("\r", "\\r").Replace("\n", "\\n")
                           + "@" + tokenizer.CurrentSourceLineNumber + "," + tokenizer.CurrentSourceCharacterPosition);
            }
            while (more);

            // "if" comes out as a Keyword only because it is listed in KeywordSequences. The last
            // entry, an empty Identifier at 3,1, is the token left when ReadNextToken returns
            // false at end of input.
            Assert.Equal(new string[] {
                "Identifier:ab@1,1", "Operator:+@1,3", "Identifier:c@1,4", "Separator: @1,5",
                "LineComment:// note@1,6", "Separator:\\r@1,13", "Separator:\\n@1,14",
                "Keyword:if@2,1", "Separator: @2,3", "Identifier:x@2,4", "Separator:\\n@2,5",
                "Identifier:@3,1" }, tokens.ToArray());
            Assert.True(tokenizer.EndOfReader);
        }

        [Fact]
        public void StreamTokenizerSplitsAnIdentifierOffALineComment()
        {
            // With no space before the slashes, the identifier must still end at the first "/" so
            // that the comment is a token of its own.
            StreamTokenizer tokenizer = new StreamTokenizer(new StringReader("x// c"));
            tokenizer.ReadNextToken();
            Assert.Equal("x", tokenizer.CurrentToken);
            Assert.Equal(StreamTokenizer.TokenType.Identifier, tokenizer.CurrentTokenType);
            tokenizer.ReadNextToken();
            Assert.Equal("// c", tokenizer.CurrentToken);
            Assert.Equal(StreamTokenizer.TokenType.LineComment, tokenizer.CurrentTokenType);
        }

        [Fact]
        public void CmdLineDictionaryKeepsFirstSwitchAndGivesEmptyForMissing()
        {
            // "plain" has no leading slash and is not counted, and the second /file is dropped, so
            // Count is 2 (file and flag).
            CmdLineDictionary args = new CmdLineDictionary(new string[] { "/file:C:\\a.txt", "plain", "/flag", "/file:other" });
            Assert.Equal("C:\\a.txt", args["file"]);
            Assert.True(args.ContainsKey("flag"));
            // A missing key gives an empty string, or the default given in the two-argument
            // indexer.
            Assert.Equal("", args["missing"]);
            Assert.Equal("x", args["missing", "x"]);
            Assert.Equal(2, args.Count);
        }

        [Fact]
        public void FormatHelperListsBytes()
        {
            // Bytes are listed in decimal between braces, separated by a comma and a space, and an
            // empty array gives "{}".
            Assert.Equal("{1, 2, 255}", FormatHelper.ToDetailedString(new byte[] { 1, 2, 255 }));
            Assert.Equal("{}", FormatHelper.ToDetailedString(new byte[0]));
        }

        [Fact]
        public void ModuloCheckDigitValidatesCodes()
        {
            foreach (string alphabet in new string[] { ModuloCheckDigit.Base10Characters, ModuloCheckDigit.Base27Characters })
            {
                // The code takes six characters from index 1 plus the alphabet's last character,
                // so each alphabet used here must have at least seven characters.
                string code = alphabet.Substring(1, 6) + alphabet[alphabet.Length - 1];
                // The check digit is placed in front of the code, and IsValid checks the whole
                // string with the digit first.
                string withDigit = ModuloCheckDigit.GetCheckDigit(code, alphabet) + code;
                Assert.True(ModuloCheckDigit.IsValid(withDigit, alphabet));
                // Position 3 is swapped for a different character of the same alphabet; changing a
                // single character must make the code invalid.
                char changed = withDigit[3] == alphabet[0] ? alphabet[1] : alphabet[0];
                Assert.False(ModuloCheckDigit.IsValid(withDigit.Substring(0, 3) + changed + withDigit.Substring(4), alphabet));
            }
            // An empty code is simply invalid, while an empty alphabet throws
            // ArgumentNullException.
            Assert.False(ModuloCheckDigit.IsValid("", ModuloCheckDigit.Base10Characters));
            Assert.Throws<ArgumentNullException>(() => ModuloCheckDigit.IsValid("12", ""));
        }
    }
}

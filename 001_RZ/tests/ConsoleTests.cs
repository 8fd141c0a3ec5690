/*
 * Tests the rz console program by running Module1.Main with command-line arguments inside a fresh
 * temporary working folder per test instance, capturing everything it prints and checking both the
 * messages and the bytes of the extracted files. The constructor makes the folder the process-wide
 * current directory, so relative names in Write, Run and the commands all resolve there; Dispose
 * restores the earlier directory and deletes the folder. Archives are built with "a" before "e" or
 * "d" read them.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace RZ.Tests
{
    /// <summary>
    /// Runs the rz commands through Module1.Main in a scratch working folder, as a user types them.
    /// </summary>
    public class ConsoleTests : IDisposable
    {
        /// <summary>
        /// A GUID in "N" format gives each test instance its own folder, so leftovers from one test
        /// never reach another.
        /// </summary>
        readonly string folder = Path.Combine(Path.GetTempPath(), "rz-console-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Captured before the constructor changes the current directory, so Dispose can put back
        /// the caller's directory.
        /// </summary>
        readonly string previous = Environment.CurrentDirectory;

        public ConsoleTests()
        {
            Directory.CreateDirectory(folder);
            Environment.CurrentDirectory = folder;
        }

        public void Dispose()
        {
            // Restored before the recursive delete, so the folder is no longer the working
            // directory while it is removed.
            Environment.CurrentDirectory = previous;
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// Output is collected by swapping Console.Out; the finally puts the real writer back even
        /// if Main throws.
        /// </summary>
        static string Run(params string[] args)
        {
            var output = new StringWriter();
            var console = Console.Out;
            Console.SetOut(output);
            try { Module1.Main(args); }
            finally { Console.SetOut(console); }
            return output.ToString();
        }

        /// <summary>
        /// A fixed seed makes the contents repeatable; the folder is made from the absolute path,
        /// while the file is written by its relative name, which lands in the same place only while
        /// the working directory is the scratch folder.
        /// </summary>
        byte[] Write(string name, int length, int seed)
        {
            var data = new byte[length];
            new Random(seed).NextBytes(data);
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(folder, name)));
            File.WriteAllBytes(name, data);
            return data;
        }

        [Fact]
        public void HelpIsPrintedForNoArgumentHelpOrAnUnknownCommand()
        {
            // Covers no arguments, both help words and an unknown command.
            foreach (var args in new[] { new string[0], new[] { "h" }, new[] { "?" }, new[] { "x" } })
            {
                var output = Run(args);
                Assert.StartsWith("Welcome to Reasonable Archiver 1.0", output);
                Assert.Contains(" rz d <name.rz> <filename> <filename> ...", output);
            }
        }

        [Fact]
        public void AddCreatesAndExtendsAnArchiveFromFilesAndFolders()
        {
            var f1 = Write("f1.bin", 5000, 1);
            Write("f2.bin", 3000, 2);
            var f3 = Write(Path.Combine("dir", "sub", "f3.txt"), 700, 3);
            Assert.Contains("The files has been added!", Run("a", "1", "x.rz", "f1.bin", "f2.bin"));
            Assert.Contains("The files has been added!", Run("a", "2", "x.rz", "dir"));
            Run("e", "x.rz", "out");
            Assert.Equal(f1, File.ReadAllBytes(Path.Combine("out", "f1.bin")));
            // Extraction flattens folders: dir/sub/f3.txt comes out as out/f3.txt.
            Assert.Equal(f3, File.ReadAllBytes(Path.Combine("out", "f3.txt")));

            // Mode 2 holds for a folder too: a file that only begins like another is stored whole.
            var a = Write(Path.Combine("copies", "a.bin"), 30000, 4);
            // b.bin is the 30000 bytes of a.bin followed by 1000 zero bytes.
            File.WriteAllBytes(Path.Combine("copies", "b.bin"), a.Concat(new byte[1000]).ToArray());
            Run("a", "2", "w.rz", "copies");
            // Both files together are 30000 + 31000 = 61000 bytes, so an archive larger than that
            // means neither was shortened by reference to the other.
            Assert.True(new FileInfo("w.rz").Length > 61000);
            Directory.CreateDirectory("empty");
            Assert.Contains("The files has been added!", Run("a", "1", "w.rz", "empty"));

            // "z" is not a valid mode, and the next call names no files.
            Assert.EndsWith("The command is not the right format!" + Environment.NewLine, Run("a", "z", "x.rz", "f1.bin"));
            Assert.EndsWith("The command is not the right format!" + Environment.NewLine, Run("a", "1", "y.rz"));
        }

        [Fact]
        public void DeleteRemovesFilesAndKeepsTheOthers()
        {
            var f1 = Write("f1.bin", 5000, 1);
            Write("f2.bin", 3000, 2);
            var f3 = Write("f3.bin", 4096, 3);
            Run("a", "1", "x.rz", "f1.bin", "f2.bin", "f3.bin");
            Assert.Contains("The files has been deleted!", Run("d", "x.rz", "f2.bin"));
            Run("e", "x.rz", "out");
            Assert.Equal(new[] { "f1.bin", "f3.bin" }, Directory.GetFiles("out").Select(Path.GetFileName).OrderBy(n => n));
            Assert.Equal(f1, File.ReadAllBytes(Path.Combine("out", "f1.bin")));
            Assert.Equal(f3, File.ReadAllBytes(Path.Combine("out", "f3.bin")));

            Assert.Contains("error, the file doesn't exist!", Run("d", "nothere.rz", "f1.bin"));
        }

        [Fact]
        public void ExtractWritesAllOrTheNamedFilesIntoTheWorkingFolderOrAPath()
        {
            var f1 = Write("f1.bin", 5000, 1);
            var f2 = Write("f2.bin", 3000, 2);
            Run("a", "2", "x.rz", "f1.bin", "f2.bin");
            Directory.CreateDirectory("work");
            // With no target path, "e" writes into the current directory, so the archive is
            // reached through "..".
            Environment.CurrentDirectory = Path.Combine(folder, "work");
            Assert.Contains("The files has been decompressed!", Run("e", Path.Combine("..", "x.rz")));
            Assert.Equal(f2, File.ReadAllBytes("f2.bin"));
            // Reset so the later relative names again point into the scratch folder.
            Environment.CurrentDirectory = folder;

            Run("e", "x.rz", "only", "f1.bin");
            Assert.Equal(new[] { Path.Combine("only", "f1.bin") }, Directory.GetFiles("only"));
            Assert.Equal(f1, File.ReadAllBytes(Path.Combine("only", "f1.bin")));

            // A target with an extension is refused, and no folder of that name is created.
            Assert.Contains("Please specify the path.", Run("e", "x.rz", "out.txt", "f1.bin"));
            Assert.False(Directory.Exists("out.txt"));
            Assert.Contains("Error, the file nothere.rz doesn't exist!", Run("e", "nothere.rz"));
        }
    }
}

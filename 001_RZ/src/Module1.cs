/*
 * Parses the command line of a console archiver and hands each command to an Archiver built on the
 * archive path. Main prints the welcome text, lower-cases args[0] and sends "a" to Add, "e" to
 * Decompress and "d" to Delete. It sends "h", "?", any other letter or an empty argument list to
 * Help. Each handler reads its own argument positions: Add takes the mode at args[1] and the
 * archive at args[2], while Decompress and Delete take the archive at args[1]. Add and Delete
 * catch any exception and print its message with a format hint, while Decompress checks the
 * argument count and that the archive exists before it builds the Archiver.
 */
using System;
using System.Collections.Generic;
using System.IO;
using RZ_Compression;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Collections.ObjectModel;
using Microsoft.VisualBasic.FileIO;

namespace RZ
{
    static class Module1
    {
        private enum ArgsName
        {
            Operation = 0,
            ArchiveName = 1

        }

        #region "fields"
         static string commandMessage;

         static string UsageMessage;

         static string welcomeMessage;
        #endregion


         /// <summary>
         /// Runs once before any member of Module1 is used, so Help has all three texts set by the
         /// time it prints them.
         /// </summary>
         static Module1()
         {
             commandMessage = " a - add; d - delete; e - extract; h - help";
             UsageMessage = " rz a <mode'1 is partial duplicate, and 2 is exact duplicate.'> <name.rz> <filename> <filename> ..." + Environment.NewLine + " rz d <name.rz> <filename> <filename> ..." + Environment.NewLine + " rz e <name.rz> <filename> <filename> ...<path>;";
             welcomeMessage = "Welcome to Reasonable Archiver 1.0";
         }


        /// <summary>
        /// Prints the command letters and then the usage lines that the static constructor put
        /// together.
        /// </summary>
        public  static void Help()
        {
            Console.WriteLine("RZ Usage:");
            Console.WriteLine(commandMessage);
            Console.WriteLine(UsageMessage);
        }

        /// <summary>
        /// Expects a, mode, archive and then one or more sources. For example, rz a 2 x.rz dir
        /// gives mode 2, archive x.rz and source dir. A missing argument or a mode that is not a
        /// number throws, and the catch below reports it.
        /// </summary>
        public  static void Add(string[] args)
        {
            try
            {
                Archiver archiver;
                // Each branch builds the Archiver on args[2] in the same way, whether or not the
                // file exists yet and whatever the mode is.
                if (File.Exists(args[2]))
                {
                    if (Conversions.ToDouble(args[1]) == 2)
                    {
                        archiver = new Archiver(args[2]);
                    }
                    else
                    {
                        archiver = new Archiver(args[2]);
                    }
                }
                else
                {
                    archiver = new Archiver(args[2]);
                }
                // If ProcessDirectory returns null, every argument from index 3 on is added one at
                // a time. Otherwise the returned collection is copied into an array and added in a
                // single call. Both paths pass the mode from args[1] as an integer.
                ReadOnlyCollection<string> files = RZHelper.ProcessDirectory(args[3]);
                if (files == null)
                {
                    for (int i = 3; i < args.Length; i++)
                    {
                        archiver.Add(args[i], Conversions.ToInteger(args[1]));
                    }
                }
                else
                {
                    string[] stringArray = new string[files.Count];
                    files.CopyTo(stringArray, 0);
                    archiver.Add(stringArray, Conversions.ToInteger(args[1]));
                }
                Console.WriteLine(string.Format("The files has been added!"));
            }
            catch (Exception exception)
            {
                Console.WriteLine(exception.Message);
                Console.WriteLine(string.Format("The command is not the right format!"));
            }
        }

        /// <summary>
        /// Expects e, archive, then an optional target path and optional file names. Two arguments
        /// extract into the current directory, three extract into args[2], and four or more extract
        /// only the listed files into args[2].
        /// </summary>
        public  static void Decompress(string[] args)
        {
            if (args.Length <= 1)
            {
                Console.WriteLine("Please specify an archive file.");
            }
            else if (File.Exists(args[1]))
            {
                Archiver archiver = new Archiver(args[1]);
                if (args.Length > 3)
                {
                    // Any argument that looks like a file name, with an extension, is rejected as
                    // the target path.
                    if (Path.GetExtension(args[2]) != "")
                    {
                        Console.WriteLine("Please specify the path.");
                    }
                    else
                    {
                        // The files to extract are args[3] to the end. For example, 5 arguments
                        // give 5 - 3 = 2 sources, args[3] and args[4].
                        string[] sources = new string[args.Length - 3];
                        for (int i = 0; i < sources.Length; i++)
                        {
                            sources[i] = args[3 + i];
                        }
                        archiver.decompress(sources, args[2]);
                    }
                }
                else if (args.Length == 3)
                {
                    archiver.decompress(args[2]);
                }
                else
                {
                    archiver.decompress(Environment.CurrentDirectory);
                }
                Console.WriteLine(string.Format("The files has been decompressed!"));
            }
            else
            {
                Console.WriteLine(string.Format("Error, the file {0} doesn't exist!", args[1]));
            }
        }

        /// <summary>
        /// Expects d, archive, then the names to remove. files gets args.Length - 2 entries, so rz
        /// d x.rz a b gives 4 - 2 = 2 names. With only d given, reading args[1] throws and the
        /// catch prints the message.
        /// </summary>
        public  static void Delete(string[] args)
        {
            try
            {
                if (File.Exists(args[1]))
                {
                    Archiver archiver = new Archiver(args[1]);
                    string[] files = new string[args.Length - 2];
                    for (int i = 0; i < files.Length; i++)
                    {
                        files[i] = args[2 + i];
                    }
                    archiver.Remove(files);
                    Console.WriteLine(string.Format("The files has been deleted!"));
                }
                else
                {
                    Console.WriteLine("error, the file doesn't exist!");
                }
            }
            catch (Exception exception)
            {
                Console.WriteLine(exception.Message);
                Console.WriteLine(string.Format("The command is not the right format!"));
            }
        }

        [STAThread]
        public  static void Main(string[] args)
        {
            Console.WriteLine(welcomeMessage);
            if (args.Length == 0)
            {
                Help();
            }
            else
            {
                // The command letter is compared in lower case, so A and a both add. Any letter
                // other than h, ?, a, e or d falls through to Help.
                string command = args[0].ToLower();
                if (command == "h" || command == "?")
                {
                    Help();
                }
                else if (command == "a")
                {
                    Add(args);
                }
                else
                {
                    if (command == "e")
                    {
                        Decompress(args);
                    }
                    else
                    {
                        if (command == "d")
                        {
                            Delete(args);
                        }
                        else
                        {
                            Help();
                        }
                    }
                }
            }
        }
    }
}

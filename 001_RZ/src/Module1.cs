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
    [StandardModule]
    sealed class Module1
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


         static Module1()
         {
             commandMessage = " a - add; d - delete; e - extract; h - help";
             // The mode argument is a number: 1 is partial duplicate and 2 is exact duplicate.
             UsageMessage = " rz a <mode'1 is partial duplicate, and 2 is exact duplicate.'> <name.rz> <filename> <filename> ..." + Environment.NewLine + " rz d <name.rz> <filename> <filename> ..." + Environment.NewLine + " rz e <name.rz> <filename> <filename> ...<path>;";
             welcomeMessage = "Welcome to Reasonable Archiver 1.0";
         }


        public  static void Help()
        {
            Console.WriteLine("RZ Usage:");
            Console.WriteLine(commandMessage);
            Console.WriteLine(UsageMessage);
        }

        public  static void Add(string[] args)
        {
            try
            {
                Archiver archiver;
                if (File.Exists(args[2]))
                {
                    // Every branch builds the Archiver the same way from args[2], whether or not
                    // the archive file already exists.
                    if (Conversions.ToDouble(args[1]) == (double)2)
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
                // args[3] is tried first as a folder. A null result means it is treated as a list
                // of single files running from args[3] to the last argument.
                ReadOnlyCollection<string> files = RZHelper.ProcessDirectory(args[3]);
                if (files == null)
                {
                    int index = 3;
                    int num2 = args.Length - 1;
                    for (int i = index; i <= num2; i++)
                    {
                        // The mode from args[1] is converted again for each file. A non-numeric
                        // mode throws here and is reported by the catch below.
                        archiver.Add(args[i], Conversions.ToInteger(args[1]));
                    };
                }
                else
                {
                    // Count - 1 + 1 is just Count, so the array exactly fits the folder listing.
                    string[] stringArray = new string[RZHelper.ProcessDirectory(args[3]).Count - 1 + 1];
                    files.CopyTo(stringArray, 0);
                    archiver.Add(stringArray, Conversions.ToInteger(args[1]));
                }
                Console.WriteLine(string.Format("The files has been added!"));
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                Console.WriteLine(exception.Message);
                Console.WriteLine(string.Format("The command is not the right format!"));
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// This method has no try/catch, so exceptions from Archiver reach the caller.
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
                    // With the VB string comparison a null value equals the empty string, so this
                    // test passes only when args[2] has no extension. Any argument that looks like
                    // a file name is rejected as the target path.
                    if (Operators.CompareString(Path.GetExtension(args[2]), null, false) != 0)
                    {
                        Console.WriteLine("Please specify the path.");
                    }
                    else
                    {
                        // The files to extract are args[3] to the end. For example, 5 arguments
                        // give 5 - 4 + 1 = 2 sources, args[3] and args[4].
                        string[] sources = new string[args.Length - 4 + 1];
                        int index = 0;
                        int num2 = args.Length - 4;
                        for (int i = index; i <= num2; i++)
                        {
                            sources[i] = args[3 + i];
                        };
                        archiver.decompress(sources, args[2]);
                    }
                }
                else if (args.Length == 3)
                {
                    archiver.decompress(args[2]);
                }
                else
                {
                    // With only the archive name given, everything is extracted to the working
                    // directory.
                    archiver.decompress(Environment.CurrentDirectory);
                }
                Console.WriteLine(string.Format("The files has been decompressed!"));
            }
            else
            {
                Console.WriteLine(string.Format("Error, the file {0} doesn't exist!", args[1]));
            }
        }

        public  static void Delete(string[] args)
        {
            int index = 0;
            Archiver archiver;
            try
            {
                if (File.Exists(args[1]))
                {
                    archiver = new Archiver(args[1]);
                    // The files to delete are args[2] to the end. For example, 4 arguments give 2
                    // names. With only two arguments the array is empty.
                    string[] files = new string[args.Length - 3 + 1];
                    int num2 = args.Length - 3;
                    for (int i = index; i <= num2; i++)
                    {
                        files[i] = args[2 + i];
                    };
                    archiver.Remove(files);
                    Console.WriteLine(string.Format("The files has been deleted!"));
                }
                else
                {
                    Console.WriteLine("error, the file doesn't exist!");
                }
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                Console.WriteLine(exception.Message);
                Console.WriteLine(string.Format("The command is not the right format!"));
                ProjectData.ClearProjectError();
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
                string a;
                // The command is lowercased first, so "A" and "a" both select add.
                a = args[0].ToLower();
                if (Operators.CompareString(a, "h", false) == 0 || Operators.CompareString(a, "?", false) == 0)
                {
                    Help();
                }
                else if (Operators.CompareString(a, "a", false) == 0)
                {
                    Add(args);
                }
                else
                {
                    if (Operators.CompareString(a, "e", false) == 0)
                    {
                        Decompress(args);
                    }
                    else
                    {
                        if (Operators.CompareString(a, "d", false) == 0)
                        {
                            Delete(args);
                        }
                        else
                        {
                            // An unknown command falls back to help and does not report an error.
                            Help();
                        }
                    }
                }
            }
        }
    }
}

/*
 * Supplies sample column values by returning lines of a text file, picked either at random or in
 * order. The first GetValue call loads the whole file into lines once; if Filename is empty, it
 * first uses a default path chosen by FilegenType. ReadLine then picks a line according to
 * RandType, and later calls only read from the loaded list.
 */
using System;

namespace Meta;

using System.Collections.Generic;
using System.IO;
using System.Threading;
using Extensions;
using Model;

public class FileGen : DataGenerator
{
    private int           currentIndex   = 0;
    private bool          initialized;
    private TableColumn   column;
    private Randomization randType = Randomization.Random;
    #region Fields.

    private     List<string> lines         = new List<string>();
    private     Random       random = new Random();
    private     FilegenType  type;
    private     int          numberOfItems;
    private     string       filename;
    private     int          size;

    #endregion Fields.

    public FileGen(FilegenType type)
    {
        this.type = type;
    }

    public override TableColumn Column { get => column; set => column = value; }
    
    private void InitData()
    {
        // Only FirstName and LastName have a default path, so for other types Filename must be set
        // before the first GetValue or DefaultFilename throws.
        if (string.IsNullOrEmpty(Filename))
        {
            Filename = DefaultFilename();
        }
        // A missing file leaves lines empty without raising an error here; the first ReadLine then
        // fails with ArgumentOutOfRangeException, because lines[0] does not exist.
        if (!File.Exists(Filename))
            return;

        using (TextReader reader = new StreamReader(Filename))
        {
            int count = 0;
            // Peek returns -1 at end of stream, so every line, including empty ones, is added to
            // the list.
            while (reader.Peek() > -1)
            {
                string line = reader.ReadLine();
                lines.Add(line);
                count++;
            }
        }
    }

    private string DefaultFilename()
    {
        switch (type)
        {
            case FilegenType.FirstName:
                return "Data\\FirstName.txt";
            case FilegenType.LastName:
                return "Data\\LastName.txt";
            case FilegenType.FolderEachFile:
            default:
                throw new System.Runtime.CompilerServices.SwitchExpressionException(type);
        }
    }
    #region Properties.

    public Randomization RandType { get => randType; set => randType = value; }

    public int NumberOfItems { get => numberOfItems; set => numberOfItems = value; }
    public string Filename { get => filename; set => filename = value; }
    public int Size { get => size; set => size = value; }

    #endregion Properties.
    #region Functions.

    public string ReadLine()
    {
        if (randType == Randomization.Random)
        {
            // Random.Next excludes the upper bound, so with 3 lines i is 0, 1 or 2, and the same
            // line can come back on later calls.
            int i = RandomIndex(0, LineCount());
            return lines[i];
        }
        else
        {
            // currentIndex wraps to 0 after the last line, so the lines repeat in order.
            string atLoc = lines[currentIndex];
            currentIndex++;
            if (currentIndex >= LineCount())
                currentIndex = 0;
            return atLoc;
        }
    }

    private int RandomIndex(int lower, int upper)
    {
        Thread.Sleep(1);
        return random.Next(lower, upper);

    }

    private int LineCount()
    {

        return lines.Count;

    }

    public enum Randomization
    {
        Random,
        Sequential
    }

    public override object GetValue()
    {
        // initialized is set only after InitData returns, so if DefaultFilename or the reader
        // throws, the next call tries loading again.
        if (!initialized)
        {
            InitData();
            initialized = true;
        }

        return ReadLine();
    }
    #endregion Functions.

    public override String Name()
    {
        string getValueResult;
        switch (type)
        {
            case FilegenType.FirstName:
                getValueResult = "First Name";
                break;
            case FilegenType.LastName:
                getValueResult = "Last Name";
                break;
            case FilegenType.FileEachLine:
                getValueResult = "File ...each line";
                break;
            case FilegenType.FolderEachFile:
                getValueResult = "Folder ...each file";
                break;
            default:
                throw new System.Runtime.CompilerServices.SwitchExpressionException(type);
        }
        return getValueResult;
    }
}

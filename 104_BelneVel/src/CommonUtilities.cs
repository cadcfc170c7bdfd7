/*
 * Provides two small helpers. The first is a disposable that runs one action when it is created
 * and another when it is disposed, so a using block can bracket work. The second holds an XML
 * settings document: it builds the file path from the application folder, loads the file while
 * writing any failure to the console, and checks for an ApplicationSettings root element.
 */
namespace BelneVel
{
    using System;
    using System.IO;
    using System.Xml;

    /// <summary>
    /// Runs onConstruction at once in the constructor and onDisposal whenever Dispose is called, so
    /// wrapping it in a using block pairs the two actions around the block.
    /// </summary>
    public class ExplicitLifeCycle : IDisposable
    {
        private Action OnDisposal;
        public ExplicitLifeCycle(Action onConstruction, Action onDisposal)
        {
            this.OnDisposal = onDisposal;
            onConstruction();
        }
        public void Dispose()
        {
            this.OnDisposal();
        }
    }
    public class PeltelinSignsXmlDocument
    {
        public XmlDocument PeltelinSignsXmlDoc { get; set; }

        public string PeltelinSignsXmlDocPath
        {
            // Rebuilt on each read from a new ApplicationFolders instance, with the file name
            // joined by a backslash.
            get { return new ApplicationFolders().AppExecutable + "\\Peltelin.Signs.xml"; }
        }

        public bool IsPeltelinSignsXmlDocLoaded()
        {
            if (PeltelinSignsXmlDoc == null)
                return false;

            return true;
        }

        public bool IsDocPathFound()
        {
            return File.Exists(PeltelinSignsXmlDocPath);
        }

        public bool IsValidPeltelinSignsXmlDocument()
        {
            // The absolute XPath matches only a root element named ApplicationSettings; a document
            // that was never loaded has no root, so this returns false.
            XmlNode checkValidDoc = PeltelinSignsXmlDoc.SelectSingleNode("/ApplicationSettings");

            if (checkValidDoc == null)
                return false;

            return true;
        }

        public PeltelinSignsXmlDocument()
        {
            PeltelinSignsXmlDoc = new XmlDocument();
        }

        public bool LoadPeltelinSignsXmlDocument()
        {
            // Derived exceptions must be caught before their base types, so ArgumentNullException
            // precedes ArgumentException and PathTooLongException precedes IOException. Each
            // handled failure is written to the console and falls through to return false.
            try
            {
                PeltelinSignsXmlDoc.Load(PeltelinSignsXmlDocPath);
                return true;
            }
            catch (XmlException e)
            {
                Console.WriteLine("XmlException: " + e.Message);
            }
            catch (ArgumentNullException e)
            {
                Console.WriteLine("ArgumentNullException: " + e.Message);
            }
            catch (ArgumentException e)
            {
                Console.WriteLine("ArgumentException: " + e.Message);
            }
            catch (PathTooLongException e)
            {
                Console.WriteLine("PathTooLongException: " + e.Message);
            }
            catch (IOException e)
            {
                Console.WriteLine("IOException: " + e.Message);
            }
            catch (UnauthorizedAccessException e)
            {
                Console.WriteLine("UnauthorizedAccessException: " + e.Message);
            }
            catch (NotSupportedException e)
            {
                Console.WriteLine("NotSupportedException: " + e.Message);
            }
            catch (System.Security.SecurityException e)
            {
                Console.WriteLine("SecurityException: " + e.Message);
            }
            return false;
        }
    }
}

/*
 * Holds chart autoscale flags and data file naming and path settings, and saves and loads them as
 * XML. WriteConfig writes a Config element holding six named child elements, and ReadConfig reads
 * a stream in that layout back into the same fields. ReadConfig stops at the first node named
 * Config. It should therefore be called with the reader already on the opening Config tag, so that
 * the node it stops at is the closing tag. The copy constructor gives a separate instance with
 * equal settings, so one copy can be edited while the other stays unchanged.
 */
using System.Xml;

namespace Calbevio.F5E_Analysis
    {
    /// <summary>
    /// Holds the chart scaling and data file naming settings, and reads and writes them as XML.
    /// </summary>
    public class PressConfig
        {
        /// <summary>
        /// Constructor.
        /// </summary>
        public PressConfig()
            {
            // Defaults used when no saved configuration is read: both axes autoscale, a fixed name
            // template, empty paths and no sub-path.
            this.autoScaleX = true;
            this.autoScaleY = true;
            this.fileNameTemplate = "%d-%MMM-%y-%h-%m-%s";
            // The paths start as empty strings rather than null, so they hold a string from the
            // start.
            this.pathRoot = "";
            this.pathSub = "";
            this.useSubPath = false;
            }

        /// <summary>
        /// Copy constructor
        /// </summary>
        public PressConfig( PressConfig pressConfigToCopy )
            {
            // Copies each of the six fields. A null argument throws NullReferenceException here.
            this.autoScaleX = pressConfigToCopy.autoScaleX;
            this.autoScaleY = pressConfigToCopy.autoScaleY;
            this.fileNameTemplate = pressConfigToCopy.fileNameTemplate;
            this.pathRoot = pressConfigToCopy.pathRoot;
            this.pathSub = pressConfigToCopy.pathSub;
            this.useSubPath = pressConfigToCopy.useSubPath;
            }

        /// <summary>
        /// Autoscales the X axis.
        /// </summary>
        public bool AutoScaleX
            {
            get 
                {
                return this.autoScaleX;
                }

            set
                {
                this.autoScaleX = value;
                }
            }

        /// <summary>
        /// Autoscales the Y axis.
        /// </summary>
        public bool AutoScaleY
            {
            get 
                {
                return this.autoScaleY;
                }

            set
                {
                this.autoScaleY = value;
                }
            }

        /// <summary>
        /// Template for the file name.
        /// </summary>
        public string FileNameTemplate
            {
            get 
                {
                return this.fileNameTemplate;
                }

            set
                {
                this.fileNameTemplate = value;
                }
            }

        /// <summary>
        /// Template for the root portion of the data file path, e.g.:
        /// 
        /// C:\5E-Data\Maintenance\Mechanical\Actuators
        /// </summary>
        public string PathRoot
            {
            get 
                {
                return this.pathRoot;
                }

            set
                {
                this.pathRoot = value;
                }
            }

        /// <summary>
        /// Template for the sub-directory path, e.g.:
        /// 
        /// Orleans
        /// </summary>
        public string PathSub
            {
            get 
                {
                return this.pathSub;
                }

            set
                {
                this.pathSub = value;
                }
            }

        /// <summary>
        /// Indicates whether to use a sub-path at all.
        /// </summary>
        public bool UseSubPath
            {
            get 
                {
                return this.useSubPath;
                }

            set
                {
                this.useSubPath = value;
                }
            }

        /// <summary>
        /// Reads configuration from an XML reader
        /// </summary>
        /// <param name="textReader"></param>
        public void ReadConfig( XmlTextReader textReader )
            {
            // Only a node named Config sets this flag. Reaching the end of input leaves the loop
            // through the break below instead.
            bool endFound = false;

            while ( !endFound )
                {
                    // Read returns false at the end of input. Any setting not yet seen keeps its
                    // current value.
                    if ( !textReader.Read() )
                        {
                        break;
                        }

                    // LocalName matches the opening and closing tags of an element alike. Each
                    // case therefore checks for an opening tag before it reads a value. Elements
                    // may appear in any order, and unknown names are skipped.
                    switch ( textReader.LocalName )
                        {
                        case "Config":
                            endFound = true;
                            break;

                        case "UseSubPath":
                            // An empty element such as <UseSubPath/> has no text child, so the
                            // field keeps its current value.
                            if ( ( textReader.IsStartElement( "UseSubPath" ) ) && ( !textReader.IsEmptyElement ) )
                                {
                                // Moves from the opening tag to its text node, whose Value is the
                                // element's content.
                                textReader.Read();
                                // bool.Parse accepts "True" or "False" in any case, which matches
                                // what WriteConfig writes. Any other text throws FormatException
                                // and stops the read, leaving the fields already set changed.
                                this.useSubPath = bool.Parse( textReader.Value );
                                }
                            break;

                        case "PathSub":
                            if ( ( textReader.IsStartElement( "PathSub" ) ) && ( !textReader.IsEmptyElement ) )
                                {
                                textReader.Read();
                                // The text is taken as it is, with no check that it forms a valid
                                // path.
                                this.pathSub = textReader.Value;
                                }
                            break;

                        case "PathRoot":
                            if ( ( textReader.IsStartElement( "PathRoot" ) ) && ( !textReader.IsEmptyElement ) )
                                {
                                textReader.Read();
                                this.pathRoot = textReader.Value;
                                }
                            break;

                        case "FileNameTemplate":
                            if ( ( textReader.IsStartElement( "FileNameTemplate" ) ) && ( !textReader.IsEmptyElement ) )
                                {
                                textReader.Read();
                                // If this element is missing, the template set by the constructor,
                                // or by an earlier read, is kept.
                                this.fileNameTemplate = textReader.Value;
                                }
                            break;

                        case "AutoScaleY":
                            if ( ( textReader.IsStartElement( "AutoScaleY" ) ) && ( !textReader.IsEmptyElement ) )
                                {
                                textReader.Read();
                                this.autoScaleY = bool.Parse( textReader.Value );
                                }
                            break;

                        case "AutoScaleX":
                            if ( ( textReader.IsStartElement( "AutoScaleX" ) ) && ( !textReader.IsEmptyElement ) )
                                {
                                textReader.Read();
                                // For example, <AutoScaleX>False</AutoScaleX> sets autoScaleX to
                                // false, while a closing tag reaching this case is skipped by the
                                // start-element check.
                                this.autoScaleX = bool.Parse( textReader.Value );
                                }
                            break;
                        }
                }
            }

        /// <summary>
        /// Writes all config data to the given XML writer
        /// </summary>
        /// <param name="textWriter"></param>
        public void WriteConfig( XmlTextWriter textWriter )
            {
            // Opens the wrapper element whose closing tag ends a later ReadConfig call.
            textWriter.WriteStartElement( "Config" );

            textWriter.WriteStartElement( "AutoScaleX" );
            // bool.ToString gives "True" or "False", which bool.Parse in ReadConfig reads back.
            textWriter.WriteString( this.autoScaleX.ToString() );
            textWriter.WriteEndElement();

            textWriter.WriteStartElement( "AutoScaleY" );
            textWriter.WriteString( this.autoScaleY.ToString() );
            textWriter.WriteEndElement();

            textWriter.WriteStartElement( "FileNameTemplate" );
            // WriteString escapes characters such as < and &, so any template text survives a
            // round trip through ReadConfig.
            textWriter.WriteString( this.fileNameTemplate );
            textWriter.WriteEndElement();

            textWriter.WriteStartElement( "PathRoot" );
            textWriter.WriteString( this.pathRoot );
            textWriter.WriteEndElement();

            textWriter.WriteStartElement( "PathSub" );
            textWriter.WriteString( this.pathSub );
            textWriter.WriteEndElement();

            textWriter.WriteStartElement( "UseSubPath" );
            textWriter.WriteString( this.useSubPath.ToString() );
            textWriter.WriteEndElement();

            // Closes Config. Nothing else may be written inside it, or ReadConfig would take those
            // nodes as settings or skip them.
            textWriter.WriteEndElement();
            }


        #region installationDriven

        // Chart scaling and data file location settings
        private bool autoScaleX;
        private bool autoScaleY;
        private string fileNameTemplate;
        /// <summary>
        /// Root folder for data files. The sub folder below it applies only when useSubPath is
        /// true.
        /// </summary>
        private string pathRoot;
        private string pathSub;
        /// <summary>
        /// Chooses whether pathSub is used at all. It is false by default.
        /// </summary>
        private bool useSubPath;

        #endregion installationDriven
        }
    }

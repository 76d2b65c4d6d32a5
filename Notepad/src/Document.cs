/*
 * Holds the state of one text document: a unique ID generated at construction, a display name, a
 * file path, the text, an encoding, and read-only and unsaved-change flags. Setting Text marks the
 * document dirty. Nothing here clears that flag, so a caller must set IsDirty back to false
 * itself.
 */
using System;
using System.Text;

namespace Notepad
{
    public class Document
    {
        private Guid id;
        private string name;
        private string fileLocation;
        private string text;
        /// <summary>
        /// Stays ASCII unless a caller assigns another encoding.
        /// </summary>
        private Encoding encodingType = Encoding.ASCII;
        private bool isReadOnly = false;
        private bool isDirty = false;

        public Guid ID
        {
            get
            {
                return (this.id);
            }
        }

        public string Name
        {
            get
            {
                return (this.name);
            }
            set
            {
                this.name = value;         
            }
        }

        public string FileLocation
        {
            get
            {
                return (this.fileLocation);
            }
            set
            {
                this.fileLocation = value;
            }
        }

        public string Text
        {
            get
            {
                return (this.text);
            }
            set
            {
                this.text = value;
                // Every assignment sets the flag, even one that stores text identical to the
                // current value.
                this.isDirty = true;
            }
        }

        public Encoding EncodingType
        {
            get
            {
                return (this.encodingType);
            }
            set
            {
                this.encodingType = value;
            }
        }

        public bool IsReadOnly
        {
            get
            {
                return (this.isReadOnly);
            }
            set
            {
                this.isReadOnly = value;
            }
        }

        public bool IsDirty
        {
            get
            {
                return (this.isDirty);
            }
            set
            {
                this.isDirty = value;
            }
        }

        public Document()
        {
            // Name, location and text stay null, so a caller has to fill them in before using
            // them.
            id = Guid.NewGuid();
        }

        public Document(string Name, string Location)
        {
            name = Name;
            this.FileLocation = Location;
            id = Guid.NewGuid();
            // Text is left null, so a document built for a named file starts out unmodified.
            this.isDirty = false;
        }

    }
}

// Stands in for Word's Documents collection: opening a file gives a Document, a missing file
// fails. The arguments after the file name are taken in the positions WordHelper passes them and
// are not used.
using System.Collections.Generic;
using System.IO;

namespace Word
{
    public class Documents
    {
        private readonly List<Document> m_Documents = new List<Document>();

        public Document OpenNoRepairDialog(object FileName, object a2 = null, object a3 = null, object a4 = null,
            object a5 = null, object a6 = null, object a7 = null, object a8 = null, object a9 = null,
            object a10 = null, object a11 = null, object a12 = null, object a13 = null, object a14 = null,
            object a15 = null, object a16 = null)
        {
            return Open(FileName);
        }

        public Document Open(object FileName, object a2 = null, object a3 = null, object a4 = null,
            object a5 = null, object a6 = null, object a7 = null, object a8 = null, object a9 = null,
            object a10 = null, object a11 = null)
        {
            string sPath = FileName.ToString();
            if (!File.Exists(sPath))
            {
                throw new FileNotFoundException("The file could not be found.", sPath);
            }
            var doc = new Document();
            m_Documents.Add(doc);
            return doc;
        }

        internal void Clear()
        {
            m_Documents.Clear();
        }
    }
}

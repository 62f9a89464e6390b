// Stands in for a Word Document, the object Documents.Open returns for an opened file. WordHelper
// calls none of its members before its COM object check stops the job.
namespace Word
{
    public class Document
    {
    }
}

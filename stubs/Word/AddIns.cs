// Stands in for Word's AddIns collection, which WordHelper asks to unload.
namespace Word
{
    public class AddIns
    {
        /// <summary>
        /// The stand-in loads no add-ins, so there is nothing to unload.
        /// </summary>
        public void Unload(bool bRemoveFromAddIns)
        {
        }
    }
}

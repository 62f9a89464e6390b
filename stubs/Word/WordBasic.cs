// Stands in for Word's WordBasic object: the auto macro switch WordHelper sets.
namespace Word
{
    public class WordBasic
    {
        private bool m_bAutoMacrosDisabled;

        public void DisableAutoMacros(int nDisable)
        {
            m_bAutoMacrosDisabled = nDisable != 0;
        }
    }
}

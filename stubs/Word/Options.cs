// Stands in for Word's Options object: the switches WordHelper turns off or on in a new instance.
namespace Word
{
    public class Options
    {
        public bool WarnBeforeSavingPrintingSendingMarkup { get; set; }
        public bool BackgroundSave { get; set; }
        public bool SavePropertiesPrompt { get; set; }
        public bool PromptUpdateStyle { get; set; }
        public bool ConfirmConversions { get; set; }
        public bool DoNotPromptForConvert { get; set; }
        public bool UpdateFieldsAtPrint { get; set; }
        public bool UpdateLinksAtPrint { get; set; }
    }
}

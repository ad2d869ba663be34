namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// A line of text, such as a name prefix or a folder.
    /// </summary>
    public class StringPreference : Preference
    {
        public StringPreference(string name, string defaultValue)
            : base(name)
        {
            Text = defaultValue;
        }

        public string Text { get; private set; }

        public override string ValueText => Text;

        public override bool SetValue(string text)
        {
            Text = text ?? "";
            return true;
        }
    }
}

namespace penDirector
{
    /// <summary>
    /// A battery alert level in the notification combo: the text shown and the percentage saved.
    /// </summary>
    public class NotificationItem
    {
        public NotificationItem(string text, int value)
        {
            Text = text;
            Value = value;
        }

        public string Text { get; private set; }

        public int Value { get; private set; }

        public override string ToString()
        {
            return Text;
        }
    }
}

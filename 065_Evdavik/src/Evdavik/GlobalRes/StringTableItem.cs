namespace Evdavik.GlobalRes
{
    /// <summary>
    /// A text of the program's translator by its key; ToString gives the translation of the
    /// current culture (the key itself when there is none).
    /// </summary>
    public class StringTableItem
    {
        public StringTableItem(string key) { Key = key; }

        public string Key { get; }

        public override string ToString() => Evdavik.Services._CentralServices.Translator(Central.Instance)[Key];
    }
}

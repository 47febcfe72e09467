namespace Translation
{
    public class TranslationStats
    {
        /// <summary>
        /// total amount of translated characters
        /// </summary>
        public long TotalCharsTranslated { get; set; }

        /// <summary>
        /// amount of translated presentations
        /// </summary>
        public long PresentationsTranslated { get; set; }

        /// <summary>
        /// remaining quota of characters
        /// </summary>
        public long CharsRemaining { get; set; }
    }
}

using System;

namespace Translation
{
    public class TranslationRequestBase
    {
        /// <summary>
        /// generated id - Guid(36)
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// enterprise id - Guid(36)
        /// </summary>
        public Guid EnterpriseId { get; set; }

        /// <summary>
        /// created datetime
        /// </summary>
        public DateTime Created { get; set; }

        /// <summary>
        /// updated datetime
        /// </summary>
        public DateTime Updated { get; set; }
    }

    public class TranslationRequest : TranslationRequestBase
    {
        /// <summary>
        /// presentation name - string
        /// </summary>
        public string PresentationName { get; set; }

        /// <summary>
        /// sum of translated chars for this request - long
        /// </summary>
        public long CharsTranslated { get; set; }

        /// <summary>
        /// id (mail)/unique indentifier for user - string
        /// </summary>
        public string UserId { get; set; }
    }
}

/*
 * Describes a section as a list of paragraph definitions. CreateSection builds each paragraph from
 * the same arguments and adds them, in list order, to a new Section.
 */
using System.Collections.Generic;
using Evdavik.Render;

namespace Evdavik
{
    public class SectionDefinition
    {
        public List<ParagraphDefinition> Paragraphs { get; set; }

        public void Add(ParagraphDefinition paraDef)
        {
            Paragraphs.Add(paraDef);
        }

        public Section CreateSection(ParagraphCreationArguments args)
        {
            var section = new Section();
            foreach (var para in Paragraphs)
                section.Add(para.CreateParagraph(args));
            return section;
        }
    }
}

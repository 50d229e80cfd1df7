/*
 * Shared rendering types: a traffic-light level, flags for whether an object renders as HTML text,
 * image or both, and interfaces through which objects receive a document or paragraph, create
 * statements, write HTML and adjust a paragraph before layout.
 */
using System;

namespace Evdavik.Render
{
    public enum AmpelLight
    {
        none = -1,
        green = 0,
        yellow = 1,
        red = 2,
        // names the business parts read (040 MehrjahresFinanzrating, 007)
        Unknown = none, Green = green, Yellow = yellow, Red = red
    }

    /// <summary>
    /// Values combine bitwise, so Text together with Image is 3.
    /// </summary>
    [Flags]
    public enum HTMLFormat
    {
        None = 0,
        Text = 1,
        Image = 2,

    }


    public interface IHTMLFormatable
    {
        HTMLFormat HTMLFormatable();
        void HTMLText(HTMLFormatter hf);
        
    }

    public interface IRenderDocument
    {
        void SetDocument(Documents.IDocument doc);
    }


    public interface IRendering
    {
        void SetData(Paragraph ri);
    }

    public interface IStatementCreator
    {
        RenderInfo CreateStatement(ParagraphCreationArguments args);
    }


    public interface IPreRender
    {
        void PreRender(Paragraph r, RenderLayoutArgs rla);
    }



}

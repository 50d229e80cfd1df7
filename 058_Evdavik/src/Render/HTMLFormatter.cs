/*
 * Turns a Windows Forms control tree into an HTML page in which each visible control handled here
 * becomes an absolutely positioned element at its Left and Top pixel offset. The constructor
 * writes the whole page at once: head, then a body filled by HtmlChilds, which picks a renderer
 * per child type and recurses through containers, so nested divs, fieldsets and inputs mirror the
 * parent-child nesting. Style and attribute calls queue values on the HtmlTextWriter that the next
 * RenderBeginTag consumes, which is why every renderer adds styles first and opens its tag after.
 * Controls with no HTML mapping are painted to bitmaps, saved through HTMLFormatArguments and
 * referenced by img tags.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using Evdavik.BaseCtrl;
using Control = System.Windows.Forms.Control;

namespace Evdavik.Render
{
    /// <summary>
    /// Format a Windows Form so it represent an HTML page
    /// </summary>
    public class HTMLFormatter
    {
        /// <summary>
        /// create html formatter with paramters and create html output for a form
        /// </summary>
        /// <param name="hfa">format parameters</param>
        /// <param name="filename">output html file</param>
        /// <param name="form">view to be processed</param>
        public HTMLFormatter(HTMLFormatArguments hfa, string filename, Control form)
        {
            // The writer is created and closed within this constructor, so the file is complete
            // when it returns; opening a StreamWriter on a path overwrites any existing file.
            this.hfa = hfa;
            hs = new HtmlTextWriter(new StreamWriter(filename));

            hs.WriteLine("<!--## Jane Doe -->");

            hs.RenderBeginTag(HtmlTextWriterTag.Html);

            hs.RenderBeginTag(HtmlTextWriterTag.Head);
            hs.RenderBeginTag(HtmlTextWriterTag.Title);
            hs.WriteLine("Intranet");
            hs.RenderEndTag();
            hs.WriteLine();
            // The stylesheet is referenced by a relative path, so a browser resolves it against
            // the HTML file's own location.
            hs.WriteLine("<link rel=stylesheet type='text/css' href='style.css'>");
            hs.RenderEndTag();
            hs.WriteLine();

            hs.RenderBeginTag(HtmlTextWriterTag.Body);

            // The form itself gets no element of its own; only its children are written, so its
            // Text and colours do not appear in the page.
            HtmlChilds(form);

            // The two end tags close body and then html, the reverse of the order they were
            // opened.
            hs.RenderEndTag();
            hs.WriteLine();
            hs.RenderEndTag();
            hs.WriteLine();
            hs.Close();
        }

        /// <summary>
        /// access html text writer
        /// </summary>
        public HtmlTextWriter hs { get; set; }

        /// <summary>
        /// access html format parameters
        /// </summary>
        public HTMLFormatArguments hfa { get; set; }

        /// <summary>
        /// create Html from contents of the given form
        /// </summary>
        /// <param name="form">window</param>
        protected void CreateHTMLForm(Control form)
        {
            // RenderCommon only queues styles, so they land on the div opened next; an absolutely
            // positioned div is the reference box for its absolutely positioned children, which
            // keeps their Left and Top, measured from this container, correct in the page.
            RenderCommon(form);

            hs.RenderBeginTag(HtmlTextWriterTag.Div);
            // The container's caption is written as the div's first text, before its children.
            Write(form.Text);

            HtmlChilds(form);

            hs.RenderEndTag();
            hs.WriteLine();
        }

        /// <summary>
        /// process the child elements of the given form
        /// </summary>
        /// <param name="form">form to be processed</param>
        /// <remarks>background images with own text are not supported</remarks>
        public void HtmlChilds(Control form)
        {
            // The bitwise & evaluates all three tests; a hidden control or one with zero width or
            // height produces no output, and neither do any of its children.
            foreach (Control ctrl in form.Controls.Cast<Control>()
                                                  .Where(ctrl => ctrl.Visible & ctrl.Width > 0 & ctrl.Height > 0))
            {
                // The order of the tests decides the renderer: a class derived from Label or
                // TextBoxBase that also implements IHTMLFormatable is still rendered as a label or
                // textbox, and only controls matching none of the earlier types reach the
                // interface check, which looks the interface up by name on the runtime type.
                // Remaining controls that have children become a nested div through
                // CreateHTMLForm.
                if (ctrl is TextBoxBase tb) RenderTextBox(tb);
                else if (ctrl is Label l) RenderLabel(l);
                else if (ctrl is Button b) RenderButton(b);
                else if (ctrl is GroupBox gb) RenderGroupBox(gb);
                else if (ctrl is CheckBox cb) RenderCheckbox(cb);
                else if (ctrl is RadioButton) RenderRadio(ctrl);
                else if (ctrl is ComboBox cbo) RenderComboBox(cbo);
                else if (ctrl.GetType().GetInterface("IHTMLFormatable") != null) ((IHTMLFormatable) ctrl).HTMLText(this);
                else if (!((ctrl is TrackBar | ctrl is ProgressBar) | ctrl.Controls.Count == 0)) CreateHTMLForm(ctrl);
                else
                {
                    // Reached by TrackBar, ProgressBar and any childless control no earlier branch
                    // handled; the control is painted to a bitmap and shown as an img at its own
                    // offset, and a null bitmap writes nothing.
                    var bmp = ScreenGenerator.PaintToImage(ctrl);
                    if (bmp != null)
                    {
                        // CreateFileName advances the counter and LastPureFileName reads it back
                        // minus one, so with prefix 'img' and extension 'png' the first image is
                        // saved as img1.png in the image directory and the src gets 'img1.png'; no
                        // other CreateFileName call may come between the two.
                        bmp.Save(hfa.CreateFileName(), hfa.imageformat);

                        hs.AddStyleAttribute("position", "absolute");
                        hs.AddStyleAttribute("top", ctrl.Top.ToString(CultureInfo.InvariantCulture) + "px");
                        hs.AddStyleAttribute("left", ctrl.Left.ToString(CultureInfo.InvariantCulture) + "px");
                        hs.AddAttribute("src", hfa.LastPureFileName());
                        hs.AddAttribute("border", "0");
                        hs.AddAttribute("width", bmp.Width.ToString());
                        hs.AddAttribute("height", bmp.Height.ToString());
                        // Width and height were already turned into strings in the queued
                        // attributes, so the bitmap can be released before the img tag is written.
                        bmp.Dispose();

                        hs.RenderBeginTag(HtmlTextWriterTag.Img);
                        hs.RenderEndTag();
                        hs.WriteLine();
                    }
                    else continue;
                }
            }
        }

        /// <summary>
        /// Clipping an HTML color
        /// </summary>
        /// <param name="c">Clipped color</param>
        /// <remarks>needed to shorten code</remarks>
        protected static string HtmlColor(Color c) => string.Format("#{0,2:X2}{1,2:X2}{2,2:X2}", c.R, c.G, c.B);

        /// <summary>
        /// transfer any control into a html image
        /// </summary>
        /// <param name="ctrl">control to create as image</param>
        public void PhotoControl(Control ctrl)
        {
            // The image goes into an absolutely positioned div, and the control's children are
            // rendered inside the same div after the img, so they lie over the picture at their
            // own offsets; a null bitmap writes nothing.
            var bmp = ScreenGenerator.PaintToImage(ctrl);
            if (bmp != null)
            {
                // The bitmap is disposed straight after saving because only its file name is used
                // below.
                bmp.Save(hfa.CreateFileName(), hfa.imageformat);
                bmp.Dispose();

                hs.AddStyleAttribute("position", "absolute");
                hs.AddStyleAttribute("top", ctrl.Top + "px");
                hs.AddStyleAttribute("left", ctrl.Left + "px");

                // The style attributes queued above belong to this div; src and border are queued
                // after it opens, so they go onto the img.
                hs.RenderBeginTag(HtmlTextWriterTag.Div);

                hs.AddAttribute("src", hfa.LastPureFileName());
                hs.AddAttribute("border", "0");
                hs.RenderBeginTag(HtmlTextWriterTag.Img);
                hs.RenderEndTag();
                hs.WriteLine();

                HtmlChilds(ctrl);

                hs.RenderEndTag();
            }
        }

        /// <summary>
        /// returns the relative width between parent and current control
        /// </summary>
        /// <param name="ctrl">control children</param>
        /// <returns>relative string width in percent</returns>
        protected string RelativeWidth(Control ctrl)
        {
            // The '0%' format multiplies by 100 and rounds, so a 150 px control in a 600 px parent
            // gives '25%', and 200 in 600 gives '33%'; a control with no parent takes the full
            // width.
            if (ctrl.Parent != null) return ((float) ctrl.Width / ctrl.Parent.Width).ToString("0%");
            return "100%";
        }

        /// <summary>
        /// create html button from a button
        /// </summary>
        /// <param name="button">button to be rendered</param>
        protected void RenderButton(Button button)
        {
            // Styles from RenderCommon and from both switches are all queued before the input
            // opens, so they all end up on that one element.
            RenderCommon(button);

            // The first switch maps the row of TextAlign to vertical-align and the second maps its
            // column to text-align; a value outside the nine named alignments adds neither.
            switch (button.TextAlign)
            {
                case ContentAlignment.BottomCenter:
                case ContentAlignment.BottomLeft:
                case ContentAlignment.BottomRight:
                    hs.AddStyleAttribute("vertical-align", "bottom");
                    break;
                case ContentAlignment.MiddleCenter:
                case ContentAlignment.MiddleLeft:
                case ContentAlignment.MiddleRight:
                    hs.AddStyleAttribute("vertical-align", "middle");
                    break;
                case ContentAlignment.TopCenter:
                case ContentAlignment.TopLeft:
                case ContentAlignment.TopRight:
                    hs.AddStyleAttribute("vertical-align", "top");
                    break;
            }

            switch (button.TextAlign)
            {
                case ContentAlignment.BottomCenter:
                    hs.AddStyleAttribute("text-align", "center");
                    hs.AddAttribute("type", "button");
                    // The text is encoded here and the false argument stops the writer from
                    // encoding it again, so '&' appears once as '&amp;'.
                    hs.AddAttribute("value", HttpUtility.HtmlEncode(button.Text), false);
                    hs.RenderBeginTag(HtmlTextWriterTag.Input);
                    HtmlChilds(button);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.BottomRight:
                    hs.AddStyleAttribute("text-align", "right");
                    hs.AddAttribute("type", "button");
                    hs.AddAttribute("value", HttpUtility.HtmlEncode(button.Text), false);
                    hs.RenderBeginTag(HtmlTextWriterTag.Input);
                    HtmlChilds(button);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.MiddleRight:
                    hs.AddStyleAttribute("text-align", "right");
                    hs.AddAttribute("type", "button");
                    hs.AddAttribute("value", HttpUtility.HtmlEncode(button.Text), false);
                    hs.RenderBeginTag(HtmlTextWriterTag.Input);
                    HtmlChilds(button);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.BottomLeft:
                    hs.AddStyleAttribute("text-align", "left");
                    hs.AddAttribute("type", "button");
                    hs.AddAttribute("value", HttpUtility.HtmlEncode(button.Text), false);
                    hs.RenderBeginTag(HtmlTextWriterTag.Input);
                    HtmlChilds(button);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.TopLeft:
                    hs.AddStyleAttribute("text-align", "left");
                    hs.AddAttribute("type", "button");
                    hs.AddAttribute("value", HttpUtility.HtmlEncode(button.Text), false);
                    hs.RenderBeginTag(HtmlTextWriterTag.Input);
                    HtmlChilds(button);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.TopCenter:
                    hs.AddStyleAttribute("text-align", "center");
                    hs.AddAttribute("type", "button");
                    hs.AddAttribute("value", HttpUtility.HtmlEncode(button.Text), false);
                    hs.RenderBeginTag(HtmlTextWriterTag.Input);
                    HtmlChilds(button);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.TopRight:
                    hs.AddStyleAttribute("text-align", "right");
                    hs.AddAttribute("type", "button");
                    hs.AddAttribute("value", HttpUtility.HtmlEncode(button.Text), false);
                    hs.RenderBeginTag(HtmlTextWriterTag.Input);
                    HtmlChilds(button);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.MiddleLeft:
                    hs.AddStyleAttribute("text-align", "left");
                    hs.AddAttribute("type", "button");
                    hs.AddAttribute("value", HttpUtility.HtmlEncode(button.Text), false);
                    hs.RenderBeginTag(HtmlTextWriterTag.Input);
                    HtmlChilds(button);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.MiddleCenter:
                    hs.AddStyleAttribute("text-align", "center");
                    hs.AddAttribute("type", "button");
                    hs.AddAttribute("value", HttpUtility.HtmlEncode(button.Text), false);
                    hs.RenderBeginTag(HtmlTextWriterTag.Input);
                    HtmlChilds(button);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                default:
                    // Without a matching alignment the input gets no text-align and keeps only the
                    // styles from RenderCommon.
                    hs.AddAttribute("type", "button");
                    hs.AddAttribute("value", HttpUtility.HtmlEncode(button.Text), false);
                    hs.RenderBeginTag(HtmlTextWriterTag.Input);
                    HtmlChilds(button);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;
            }
        }

        /// <summary>
        /// Render a Checkbox in CSS2 layer
        /// </summary>
        /// <param name="checkbox">Checkbox to render</param>
        protected void RenderCheckbox(CheckBox checkbox)
        {
            // RenderCommon is not used here, so the control's font, size and anchoring are not
            // applied; the box is fixed at 10 by 10 px and the caption goes into a separate div.
            hs.AddStyleAttribute("position", "absolute");
            if (!checkbox.BackColor.Equals(Color.Transparent))
                hs.AddStyleAttribute("background-color", HtmlColor(checkbox.BackColor));
            hs.AddStyleAttribute("top", checkbox.Top.ToString() + "px");
            hs.AddStyleAttribute("left", checkbox.Left.ToString() + "px");

            hs.AddStyleAttribute("width", "10px");
            hs.AddStyleAttribute("height", "10px");
            hs.AddAttribute("type", "checkbox");
            if (checkbox.Checked) hs.AddAttribute("checked", "checked");

            hs.RenderBeginTag(HtmlTextWriterTag.Input);
            hs.RenderEndTag();

            // Render the text
            hs.AddStyleAttribute("position", "absolute");
            hs.AddStyleAttribute("top", checkbox.Top + "px");
            // The addition runs before the string concatenation, so Left 40 gives '52px', placing
            // the caption 12 px right of the box.
            hs.AddStyleAttribute("left", checkbox.Left + 12 + "px");
            hs.RenderBeginTag(HtmlTextWriterTag.Div);
            Write(checkbox.Text);
            hs.RenderEndTag();
            hs.WriteLine();
        }

        /// <summary>
        /// Render Combobox of .NET to HTML code
        /// </summary>
        /// <param name="cb">Combobox to render</param>
        protected void RenderComboBox(ComboBox cb)
        {
            // The combo's current Text is written inside the select ahead of the options, and each
            // item becomes one option from its ToString.
            RenderCommon(cb);
            hs.RenderBeginTag(HtmlTextWriterTag.Select);
            Write(cb.Text);
            foreach (object o in cb.Items)
            {
                hs.RenderBeginTag(HtmlTextWriterTag.Option);
                // Option texts are encoded through the Write helper.
                Write(o.ToString());
                hs.RenderEndTag();
                hs.WriteLine();
            }

            hs.RenderEndTag();
            hs.WriteLine();
        }

        /// <summary>
        /// encapsulate the generic attributes, needed to render within absolute positioned div's
        /// </summary>
        /// <param name="ctrl">control to be rendered relative to container</param>
        protected void RenderCommon(Control ctrl)
        {
            // Each caller must open its tag right after this method, since the queued styles
            // attach to the next RenderBeginTag.
            hs.AddStyleAttribute("position", "absolute");

            // IsSubclassOf is false for BaseControl itself, so only derived controls get the
            // background image.
            if (ctrl.GetType().IsSubclassOf(typeof(BaseControl)))
                hs.AddStyleAttribute("background-image", "url(background.jpg)");

            // A Transparent back colour emits no background-color; HtmlColor drops alpha and
            // writes two hex digits per channel, so R 255, G 128, B 0 becomes '#FF8000'.
            if (!ctrl.BackColor.Equals(Color.Transparent))
                hs.AddStyleAttribute("background-color", HtmlColor(ctrl.BackColor));

            hs.AddStyleAttribute("font-family", "'" + ctrl.Font.FontFamily.Name + "'");
            // The invariant culture keeps a dot as decimal separator, so a size of 8.25 stays
            // '8.25pt' on systems that use a comma.
            hs.AddStyleAttribute("font-size", ctrl.Font.Size.ToString(CultureInfo.InvariantCulture) + "pt");
            hs.AddStyleAttribute("color", HtmlColor(ctrl.ForeColor));

            if (ctrl.Font.Bold)
                hs.AddStyleAttribute("font-weight", "bold");

            hs.AddStyleAttribute("top", ctrl.Top.ToString() + "px");
            hs.AddStyleAttribute("left", ctrl.Left.ToString() + "px");

            // A control docked to fill gets 100% in both dimensions; otherwise a dimension is
            // relative only when the control is anchored on both opposite sides, which is when it
            // stretches with its parent.
            if (ctrl.Dock != DockStyle.Fill)
            {
                // Anchored left and right, a 150 px control in a 600 px parent gets width '25%';
                // any other anchoring keeps its pixel width.
                if ((ctrl.Anchor & (AnchorStyles.Left | AnchorStyles.Right)) !=
                       (AnchorStyles.Left | AnchorStyles.Right))
                {
                    hs.AddStyleAttribute("width", ctrl.Width.ToString() + "px");
                }
                else
                {
                    hs.AddStyleAttribute("width", RelativeWidth(ctrl));
                }

                if ((ctrl.Anchor & (AnchorStyles.Top | AnchorStyles.Bottom)) !=
                    (AnchorStyles.Top | AnchorStyles.Bottom))
                {
                    hs.AddStyleAttribute("height", ctrl.Height.ToString() + "px");
                }
                else
                {
                    // Height anchored top and bottom uses the height ratio to the parent.
                    hs.AddStyleAttribute("height", ctrl.Parent != null ? ((float) ctrl.Height / ctrl.Parent.Height).ToString("0%") : "100%");
                }
            }
            else
            {
                hs.AddStyleAttribute("width", "100%");
                hs.AddStyleAttribute("height", "100%");
            }
        }

        /// <summary>
        /// create html code for GroupBox
        /// </summary>
        /// <param name="groupbox">Groupbox to be rendered</param>
        protected void RenderGroupBox(GroupBox groupbox)
        {
            // The fieldset takes its pixel position and size directly instead of through
            // RenderCommon, so anchoring, docking and font are not applied to it.
            hs.AddStyleAttribute("position", "absolute");
            if (!groupbox.BackColor.Equals(Color.Transparent))
                hs.AddStyleAttribute("background-color", HtmlColor(groupbox.BackColor));
            hs.AddStyleAttribute("top", groupbox.Top.ToString(CultureInfo.InvariantCulture) + "px");
            hs.AddStyleAttribute("left", groupbox.Left.ToString(CultureInfo.InvariantCulture) + "px");
            hs.AddStyleAttribute("width", groupbox.Width.ToString(CultureInfo.InvariantCulture) + "px");
            hs.AddStyleAttribute("height", groupbox.Height.ToString(CultureInfo.InvariantCulture) + "px");
            hs.RenderBeginTag(HtmlTextWriterTag.Fieldset);
            // CompareString returns 0 for equal strings, so a legend is written only when the
            // group box has a non-empty caption.
            if (!Operators.CompareString(groupbox.Text, "", false).Equals(0))
            {
                // These font styles are queued after the fieldset opened, so they apply to the
                // legend only.
                hs.AddStyleAttribute("font-family", "'" + groupbox.Font.FontFamily.Name + "'");
                hs.AddStyleAttribute("font-size", groupbox.Font.Size.ToString(CultureInfo.InvariantCulture) + "pt");
                hs.AddStyleAttribute("color", HtmlColor(groupbox.ForeColor));
                hs.RenderBeginTag(HtmlTextWriterTag.Legend);
                Write(groupbox.Text);
                hs.RenderEndTag();
                hs.WriteLine();
            }
            // The children go inside the fieldset after any legend, and their offsets are measured
            // from the group box.
            HtmlChilds(groupbox);
            hs.RenderEndTag();
            hs.WriteLine();
        }

        /// <summary>
        /// Render a Label in CSS2 layer
        /// </summary>
        /// <param name="label">Label to be rendered</param>
        protected void RenderLabel(Label label)
        {
            // Works like RenderButton, but the text and children are written inside a div instead
            // of an input.
            RenderCommon(label);

            switch (label.TextAlign)
            {
                case ContentAlignment.BottomCenter:
                case ContentAlignment.BottomLeft:
                case ContentAlignment.BottomRight:
                    hs.AddStyleAttribute("vertical-align", "bottom");
                    break;
                case ContentAlignment.MiddleCenter:
                case ContentAlignment.MiddleLeft:
                case ContentAlignment.MiddleRight:
                    hs.AddStyleAttribute("vertical-align", "middle");
                    break;
                case ContentAlignment.TopCenter:
                case ContentAlignment.TopLeft:
                case ContentAlignment.TopRight:
                    hs.AddStyleAttribute("vertical-align", "top");
                    break;
            }

            switch (label.TextAlign)
            {
                case ContentAlignment.BottomCenter:
                    hs.AddStyleAttribute("text-align", "center");
                    hs.RenderBeginTag(HtmlTextWriterTag.Div);
                    Write(label.Text);
                    HtmlChilds(label);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.BottomRight:
                    hs.AddStyleAttribute("text-align", "right");
                    hs.RenderBeginTag(HtmlTextWriterTag.Div);
                    Write(label.Text);
                    HtmlChilds(label);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.MiddleRight:
                    hs.AddStyleAttribute("text-align", "right");
                    hs.RenderBeginTag(HtmlTextWriterTag.Div);
                    Write(label.Text);
                    HtmlChilds(label);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.BottomLeft:
                    hs.AddStyleAttribute("text-align", "left");
                    hs.RenderBeginTag(HtmlTextWriterTag.Div);
                    Write(label.Text);
                    HtmlChilds(label);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.TopLeft:
                    hs.AddStyleAttribute("text-align", "left");
                    hs.RenderBeginTag(HtmlTextWriterTag.Div);
                    Write(label.Text);
                    HtmlChilds(label);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.TopCenter:
                    hs.AddStyleAttribute("text-align", "center");
                    hs.RenderBeginTag(HtmlTextWriterTag.Div);
                    Write(label.Text);
                    HtmlChilds(label);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.TopRight:
                    hs.AddStyleAttribute("text-align", "right");
                    hs.RenderBeginTag(HtmlTextWriterTag.Div);
                    Write(label.Text);
                    HtmlChilds(label);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.MiddleLeft:
                    hs.AddStyleAttribute("text-align", "left");
                    hs.RenderBeginTag(HtmlTextWriterTag.Div);
                    Write(label.Text);
                    HtmlChilds(label);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                case ContentAlignment.MiddleCenter:
                    hs.AddStyleAttribute("text-align", "center");
                    hs.RenderBeginTag(HtmlTextWriterTag.Div);
                    Write(label.Text);
                    HtmlChilds(label);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;

                default:
                    hs.RenderBeginTag(HtmlTextWriterTag.Div);
                    Write(label.Text);
                    HtmlChilds(label);
                    hs.RenderEndTag();
                    hs.WriteLine();
                    break;
            }
        }

        /// <summary>
        /// Render a Radiobutton in CSS2 layer
        /// </summary>
        /// <param name="form">Radiobutton to be rendered</param>
        protected void RenderRadio(Control form)
        {
            // The cast relies on HtmlChilds sending only RadioButton instances here; as with the
            // checkbox, the circle is 10 by 10 px and the caption sits in its own div 12 px to the
            // right.
            hs.AddStyleAttribute("position", "absolute");
            hs.AddStyleAttribute("top", form.Top + "px");
            hs.AddStyleAttribute("left", form.Left + "px");
            hs.AddStyleAttribute("width", "10px");
            hs.AddStyleAttribute("height", "10px");
            hs.AddAttribute("type", "radio");
            if (((RadioButton) form).Checked) hs.AddAttribute("checked", "checked");

            hs.RenderBeginTag(HtmlTextWriterTag.Input);
            hs.RenderEndTag();

            // Render the text
            hs.AddStyleAttribute("position", "absolute");
            hs.AddStyleAttribute("top", form.Top + "px");
            // checked makes an int overflow of Left + 12 throw instead of wrapping; Left 40 gives
            // '52px'.
            hs.AddStyleAttribute("left", checked(form.Left + 12).ToString() + "px");
            hs.RenderBeginTag(HtmlTextWriterTag.Div);
            Write(form.Text);
            hs.RenderEndTag();
            hs.WriteLine();
        }

        /// <summary>
        /// Render a TextBox in CSS2 layer
        /// </summary>
        /// <param name="textbox">TextBoxBase to be rendered</param>
        protected void RenderTextBox(TextBoxBase textbox)
        {
            // A TextBox gets its HorizontalAlignment in lower case, such as 'center', while any
            // other TextBoxBase, such as a RichTextBox, gets 'left'.
            RenderCommon(textbox);
            // The text-align style takes the textbox's alignment as its value.
            hs.AddStyleAttribute("text-align", textbox is TextBox t ? t.TextAlign.ToString().ToLowerInvariant() : "left");
            // A single-line box becomes an input whose text sits in the value attribute, encoded
            // once as for buttons; a multiline box becomes a textarea whose text is written as its
            // content.
            if (!textbox.Multiline)
            {
                hs.AddAttribute("value", HttpUtility.HtmlEncode(textbox.Text), false);
                hs.RenderBeginTag(HtmlTextWriterTag.Input);
            }
            else
            {
                hs.RenderBeginTag(HtmlTextWriterTag.Textarea);
                Write(textbox.Text);
            }
            // The children and the end tag follow, closing whichever of the two tags was opened
            // above.
            HtmlChilds(textbox);
            hs.RenderEndTag();
            hs.WriteLine();
        }

        /// <summary>
        /// decode windows and special strings to valid html
        /// </summary>
        /// <param name="s">Text to be written</param>
        protected void Write(string s)
        {
            // The euro sign is replaced after encoding, so the '&' of its entity is not encoded a
            // second time.
            s = HttpUtility.HtmlEncode(s);
            s = s.Replace("€", "&euro;");
            hs.Write(s);
        }

        /// <summary>
        /// decode windows and special strings to valid html
        /// </summary>
        /// <param name="s">Text to be written</param>
        protected void WriteLine(string s)
        {
            // The same encoding as Write, followed by a line break.
            Write(s);
            hs.WriteLine();
        }
    }
}

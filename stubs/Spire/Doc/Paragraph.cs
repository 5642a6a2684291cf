// Stand-in for the commercial Spire.Doc library (paragraphs, found text and character format):
// only the members that ReportGenNet calls, doing the work through NPOI's XWPF.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using NPOI.OpenXmlFormats.Wordprocessing;
using NPOI.XWPF.UserModel;
using Spire.Doc.Fields;

namespace Spire.Doc.Documents
{
	// Placement of a picture. This stand-in places every picture inline: the other values are only
	// carried from one picture to another.
	public enum TextWrappingStyle { Inline }

	public enum TextWrappingType { }

	public enum VerticalOrigin { }

	public enum HorizontalOrigin { }

	/// <summary>
	/// A paragraph: its children are its runs, a picture, a field mark, an OLE object or text.
	/// </summary>
	public class Paragraph : DocumentObject
	{
		internal Paragraph(XWPFParagraph paragraph, DocumentObject owner) : base(owner)
		{
			Inner = paragraph;
		}

		internal XWPFParagraph Inner { get; private set; }

		/// <summary>
		/// The text of the runs (line breaks and tabs left out).
		/// </summary>
		public string Text
		{
			get { return string.Concat(Inner.Runs.Select(RunText)); }
		}

		/// <summary>
		/// The first place of the text, case ignored and inside words too (as the library asks),
		/// which may run across several runs; null when there is none.
		/// </summary>
		public TextSelection Find(string given, bool caseSensitive, bool wholeWord)
		{
			int at = Text.IndexOf(given, StringComparison.OrdinalIgnoreCase);
			return at < 0 ? null : new TextSelection(this, at, given.Length);
		}

		/// <summary>
		/// Adds the image as a PNG picture in a new run at the end, in its size at 96 dpi.
		/// </summary>
		public DocPicture AppendPicture(Image image)
		{
			XWPFRun run = Inner.CreateRun();
			using (var stream = new MemoryStream())
			{
				image.Save(stream, ImageFormat.Png);
				stream.Position = 0;
				run.AddPicture(stream, (int)PictureType.PNG, "picture.png", image.Width * DocPicture.EmuPerPixel, image.Height * DocPicture.EmuPerPixel);
			}
			Changed();
			return (DocPicture)Children.Last();
		}

		internal override List<DocumentObject> LoadChildren()
		{
			var children = new List<DocumentObject>();
			foreach (XWPFRun run in Inner.Runs)
			{
				CT_R r = run.GetCTR();
				if (run.GetEmbeddedPictures().Count > 0)
					children.Add(new DocPicture(run, this));
				else if (r.Items.OfType<CT_FldChar>().Any())
					children.Add(new FieldMark(this));
				else if (r.Items.OfType<CT_Object>().Any())
					children.Add(new DocOleObject(this));
				else
					children.Add(new DocumentObject(this));
			}
			return children;
		}

		internal override void RemoveChild(int index)
		{
			Inner.RemoveRun(index);
		}

		internal static string RunText(XWPFRun run)
		{
			return string.Concat(run.GetCTR().GetTList().Select(t => t.Value));
		}

		/// <summary>
		/// Replaces the text of a run; a vertical tab becomes a line break.
		/// </summary>
		internal static void SetRunText(XWPFRun run, string text)
		{
			CT_R r = run.GetCTR();
			while (r.SizeOfTArray() > 0)
				r.RemoveT(0);
			string[] lines = text.Split('\v');
			for (int i = 0; i < lines.Length; i++)
			{
				if (i > 0)
					run.AddBreak(BreakType.TEXTWRAPPING);
				run.SetText(lines[i], r.SizeOfTArray());
			}
		}

		/// <summary>
		/// A new run at position, formatted like model (NPOI's InsertNewRun at the end writes the
		/// run first in the file, so the end takes CreateRun).
		/// </summary>
		internal XWPFRun InsertRun(int position, XWPFRun model)
		{
			XWPFRun run = position == Inner.Runs.Count ? Inner.CreateRun() : Inner.InsertNewRun(position);
			CT_RPr format = model.GetCTR().rPr;
			if (format != null)
				run.GetCTR().rPr = (CT_RPr)typeof(object).GetMethod("MemberwiseClone", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(format, null);
			return run;
		}
	}

	/// <summary>
	/// Text found in a paragraph.
	/// </summary>
	public class TextSelection
	{
		readonly Paragraph m_paragraph;
		readonly int m_start, m_length;
		TextRange m_range;

		internal TextSelection(Paragraph paragraph, int start, int length)
		{
			m_paragraph = paragraph;
			m_start = start;
			m_length = length;
		}

		/// <summary>
		/// Makes the found text one run of its own (splitting the runs at its ends) and gives it.
		/// </summary>
		public TextRange GetAsOneRange()
		{
			if (m_range != null)
				return m_range;
			IList<XWPFRun> runs = m_paragraph.Inner.Runs;
			int first = -1, last = -1, firstOffset = 0, lastEnd = 0, pos = 0;
			for (int i = 0; i < runs.Count; i++)
			{
				int length = Paragraph.RunText(runs[i]).Length;
				if (first < 0 && m_start < pos + length)
				{
					first = i;
					firstOffset = m_start - pos;
				}
				if (last < 0 && m_start + m_length <= pos + length)
				{
					last = i;
					lastEnd = m_start + m_length - pos;
				}
				pos += length;
			}
			string firstText = Paragraph.RunText(runs[first]), lastText = Paragraph.RunText(runs[last]);
			string found = m_paragraph.Text.Substring(m_start, m_length);
			XWPFRun run;
			if (first == last && firstOffset == 0 && lastEnd == lastText.Length)
			{
				run = runs[first];
			}
			else
			{
				XWPFRun model = runs[first];
				for (int i = first + 1; i < last; i++)
					Paragraph.SetRunText(runs[i], "");
				if (first == last)
					Paragraph.SetRunText(m_paragraph.InsertRun(first + 1, model), lastText.Substring(lastEnd));
				else
					Paragraph.SetRunText(runs[last], lastText.Substring(lastEnd));
				Paragraph.SetRunText(model, firstText.Substring(0, firstOffset));
				run = m_paragraph.InsertRun(first + 1, model);
				Paragraph.SetRunText(run, found);
			}
			m_paragraph.Changed();
			return m_range = new TextRange(run, m_paragraph);
		}
	}

	/// <summary>
	/// Colours of a run, as RRGGBB in the file.
	/// </summary>
	public class CharacterFormat
	{
		readonly XWPFRun m_run;

		internal CharacterFormat(XWPFRun run)
		{
			m_run = run;
		}

		CT_RPr Properties
		{
			get { return m_run.GetCTR().rPr ?? m_run.GetCTR().AddNewRPr(); }
		}

		public Color TextColor
		{
			set { Properties.color = new CT_Color { val = ToHex(value) }; }
		}

		public Color TextBackgroundColor
		{
			set { Properties.shd = new CT_Shd { val = ST_Shd.clear, fill = ToHex(value) }; }
		}

		internal static string ToHex(Color color)
		{
			return string.Format("{0:X2}{1:X2}{2:X2}", color.R, color.G, color.B);
		}
	}
}

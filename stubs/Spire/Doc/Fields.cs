// Stand-in for the commercial Spire.Doc library (run objects: picture, text, field mark, OLE
// object): only the members that ReportGenNet calls, doing the work through NPOI's XWPF.
using System.Linq;
using NPOI.OpenXmlFormats.Dml;
using NPOI.XWPF.UserModel;
using Spire.Doc.Documents;

namespace Spire.Doc.Fields
{
	/// <summary>
	/// The text of one run.
	/// </summary>
	public class TextRange : DocumentObject
	{
		readonly XWPFRun m_run;

		internal TextRange(XWPFRun run, DocumentObject owner) : base(owner)
		{
			m_run = run;
		}

		public string Text
		{
			set
			{
				Paragraph.SetRunText(m_run, value);
				Owner.Changed();
			}
		}

		public CharacterFormat CharacterFormat
		{
			get { return new CharacterFormat(m_run); }
		}
	}

	/// <summary>
	/// A run holding a picture; sizes in points. Placement values are carried, not applied: the
	/// stand-in keeps pictures where they stand (a new one inline).
	/// </summary>
	public class DocPicture : DocumentObject
	{
		internal const int EmuPerPixel = 9525;
		const float EmuPerPoint = 12700;
		readonly XWPFRun m_run;

		internal DocPicture(XWPFRun run, DocumentObject owner) : base(owner)
		{
			m_run = run;
		}

		public TextWrappingStyle TextWrappingStyle { get; set; }
		public TextWrappingType TextWrappingType { get; set; }
		public VerticalOrigin VerticalOrigin { get; set; }
		public HorizontalOrigin HorizontalOrigin { get; set; }
		public float VerticalPosition { get; set; }
		public float HorizontalPosition { get; set; }
		public float DistanceLeft { get; set; }
		public float DistanceTop { get; set; }
		public bool IsUnderText { get; set; }

		public float Width
		{
			get { return Extent.cx / EmuPerPoint; }
			set { SetSize((long)(value * EmuPerPoint), Extent.cy); }
		}

		public float Height
		{
			get { return Extent.cy / EmuPerPoint; }
			set { SetSize(Extent.cx, (long)(value * EmuPerPoint)); }
		}

		NPOI.OpenXmlFormats.Dml.WordProcessing.CT_PositiveSize2D Extent
		{
			get
			{
				var drawing = m_run.GetCTR().GetDrawingList().First();
				return drawing.inline.Count > 0 ? drawing.inline[0].extent : drawing.anchor[0].extent;
			}
		}

		// The size is held twice: by the drawing's extent and by the picture's own shape.
		void SetSize(long cx, long cy)
		{
			Extent.cx = cx;
			Extent.cy = cy;
			CT_PositiveSize2D ext = m_run.GetEmbeddedPictures().First().GetCTPicture().spPr.xfrm.ext;
			ext.cx = cx;
			ext.cy = cy;
		}
	}

	/// <summary>
	/// A run holding a field's begin, separate or end mark.
	/// </summary>
	public class FieldMark : DocumentObject
	{
		internal FieldMark(DocumentObject owner) : base(owner)
		{
		}
	}

	/// <summary>
	/// A run holding an embedded OLE object.
	/// </summary>
	public class DocOleObject : DocumentObject
	{
		internal DocOleObject(DocumentObject owner) : base(owner)
		{
		}
	}
}

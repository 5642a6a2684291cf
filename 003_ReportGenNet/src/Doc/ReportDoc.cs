/*
 * Fills a Spire.Doc template with report data and saves it. GenerateReport loads the template,
 * replaces each $ placeholder in every paragraph with the matching value from
 * ReportData.Attributes, swaps the tallest picture for the image file at ImagePath, and saves the
 * result. TraverseDocument recurses through all child objects, doing the text replacement and
 * recording the placeholder picture, its parent and its position in three fields that
 * ReplacePicture reads afterwards. SaveReport closes and drops the template, so each
 * GenerateReport call reloads it from templatePath.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using Spire.Doc;
using Spire.Doc.Fields;
using Spire.Doc.Documents;
using ReportGenNet.Extensions;
using ImageUtil = ReportGenNet.ImageUtil;

namespace ReportGenNet.Doc
{
class ReportDoc : IReportFormatGenerator, IDisposable
{

   private readonly ReportData m_data;
   private Document m_template;
   private DocPicture m_picture; // placeholder picture found in template, it will be replaced with ImagePath
   private DocumentObject m_imageContainer; // parent object of the placeholder
   private int m_imageIndex; // index of placeholder in the container parent

   public ReportDoc(ReportData data)
   {
      m_data = data;
   }

   public void GenerateReport(string templatePath, string documentPath)
   {
      LoadTemplate(templatePath);
      CreateReport();
      SaveReport(documentPath);
   }

   public int ProgressStatus
   {
      get { return 0; }
   }

   /// <summary>
   /// Closes the template only while it is still open, which is the case when GenerateReport threw
   /// before SaveReport finished.
   /// </summary>
   public void Dispose()
   {
      if (m_template != null)
      {
         m_template.Close();
         m_template = null;
      }
      m_picture = null;
      m_imageContainer = null;
   }

   /// <summary>
   /// The extension is compared in lower case, so .DOCX is accepted; any extension outside the five
   /// listed throws ArgumentException before a Document is created.
   /// </summary>
   void LoadTemplate(string templatePath)
   {
      FileFormat fileFormat;
      string ext = Path.GetExtension(templatePath).ToLower();
      switch (ext)
      {
         case ".doc":
            fileFormat = FileFormat.Doc;
            break;
         case ".docx":
            fileFormat = FileFormat.Docx;
            break;
         case ".rtf":
            fileFormat = FileFormat.Rtf;
            break;
         case ".xps":
            fileFormat = FileFormat.Xps;
            break;
         case ".pdf":
            fileFormat = FileFormat.PDF;
            break;
         default:
            throw new ArgumentException("Unsupported file type");
      }

      m_template = new Document();
      m_template.LoadFromFileInReadMode(templatePath, fileFormat);
   }

   void CreateReport()
   {
      // Traversal must come first, because it records the placeholder picture that ReplacePicture
      // removes and replaces.
      TraverseDocument(m_template);
      ReplacePicture();
   }

   void TraverseDocument(Spire.Doc.DocumentObject obj)
   {
      for (int i = 0; i < obj.ChildObjects.Count; ++i)
      {
         DocumentObject child = obj.ChildObjects[i];
         if (child is Paragraph)
         {
            Paragraph par = (Paragraph)child;
            // Re-reads the paragraph text after each replacement until no placeholder remains
            // after the last value written, so a value that holds a placeholder is not expanded.
            int pos = 0;
            while (true)
            {
               // Does this paragraph contain any variable attributes?
               string text = par.Text;
               AttributeMap.Variable var = new AttributeMap.Variable();
               Match m = AttributeMap.FindVariable(ref var, text, pos);
               if (m == null)
                  break;

               // Find value for the specified variable
               var.marker = '$'; // doc only supports $ markers
               string varKey = var.BuildKey();
               string value = m_data.Attributes.GetValue(varKey);
               // An unindexed placeholder with no entry falls back to its first indexed entry: if
               // $ABC$ is missing and $ABC$/1$ exists, that value is used and var.index becomes 1,
               // which ChooseColor then receives.
               if (value == null)
               {
                  if (var.index == 0)
                  {
                     varKey = varKey + "/1$";
                     value = m_data.Attributes.GetValue(varKey);
                     if (value != null)
                        var.index = 1;
                  }
               }
               bool isNumeric;
               if (value != null)
               {
                  isNumeric = FormatNumeric(ref value, m.Groups[1].Value);
               }
               else
               {
                  // A placeholder with no value is still replaced, with empty text, so it
                  // disappears from the output.
                  value = "";
                  isNumeric = false;
               }
               if (isNumeric == false)
               {
                  // A vertical tab is the character Word documents use for a manual line break
                  // inside a paragraph.
                  value = value.Replace("|", "\v");
               }

               // Handle background color for tables
               ReportData.CellColor color = m_data.ChooseColor(var);

               // Search and replace with replacement text (or format code)
               string textToFind = m.Value;
               TextSelection selection = par.Find(textToFind, false, false);
               if (selection != null)
               {
                  selection.GetAsOneRange().Text = value;
                  // Moves pos past the value just written by adding the change in paragraph
                  // length. In "Total $T$ kg" with value 42, m.Index 6 plus m.Length 3 gives 9 and
                  // the text shrinks by 1, so pos becomes 8, right after 42.
                  pos = m.Index + m.Length + par.Text.Length - text.Length;

                  if (color.found)
                  {
                     // A cell target colours the replaced text. A background target colours the
                     // whole table cell when the paragraph's direct owner is a cell, and otherwise
                     // only the text's background.
                     switch (color.target)
                     {
                        case ReportData.CellColor.Target.cell :
                           selection.GetAsOneRange().CharacterFormat.TextColor = color.color;
                           break;
                        case ReportData.CellColor.Target.background :
                           var cell = GetContainingTableCell(par);
                           if (cell != null)
                           {
                              cell.CellFormat.BackColor = color.color;
                           }
                           else
                           {
                              selection.GetAsOneRange().CharacterFormat.TextBackgroundColor = color.color;
                           }
                           break;
                        default :
                           System.Diagnostics.Debug.Assert(false); // unknown color target
                           break;
                     }
                  }

               }
               else
               {
                  System.Diagnostics.Debug.Assert(false); // the text to find should always exist
                  break;
               }
            }
         }
         else if (child is DocPicture)
         {
            // Save reference to template picture (it will be replaced with actual image later)
            DocPicture pic = (DocPicture)child;
            // Only a strictly taller picture replaces the current pick, so on equal heights the
            // first one found is kept; the parent and index let ReplacePicture remove it in place.
            if (m_picture == null || pic.Height > m_picture.Height) // height identifies placeholder
            {
               m_picture = pic;
               m_imageContainer = obj;
               m_imageIndex = i;
            }
         }

         // Recurses into every child, paragraphs included, so a picture inside a paragraph is
         // recorded with that paragraph as its container, which ReplacePicture casts to Paragraph.
         TraverseDocument(child);
      }
   }

   /// <summary>
   /// Checks only the paragraph's direct owner; it returns null for a null paragraph or any other
   /// owner.
   /// </summary>
   TableCell GetContainingTableCell(Paragraph par)
   {
      TableCell cell = null;
      if (par != null)
      {
         cell = par.Owner as TableCell;
      }
      return cell;
   }

   /// <summary>
   /// The new picture is appended at the end of the container paragraph rather than at the old
   /// index, then given the placeholder's position, wrapping and fitted size.
   /// </summary>
   void ReplacePicture()
   {
      if (m_picture == null || m_data.ImagePath == null)
         return;

      if (System.IO.File.Exists(m_data.ImagePath) == false)
      {
         throw new ReportException(string.Format("Image file not found: '{0}'", m_data.ImagePath));
      }

      // clean up markers surrounding placeholder
      int numChildObject = m_imageContainer.ChildObjects.Count;
      // When a FieldMark follows the picture, the picture is removed first and the FieldMark
      // shifts into m_imageIndex, so the next RemoveAt drops it; otherwise that RemoveAt drops the
      // picture itself.
      if (m_imageIndex + 1 < numChildObject &&
         m_imageContainer.ChildObjects[m_imageIndex + 1] is FieldMark)
      {
         m_imageContainer.ChildObjects.RemoveAt(m_imageIndex);
      }
      m_imageContainer.ChildObjects.RemoveAt(m_imageIndex);

      numChildObject = m_imageContainer.ChildObjects.Count;
      // An OLE object two places before the old index, with a FieldMark between, is removed along
      // with that mark; the mark goes first so the object is still at index minus 2.
      if (m_imageIndex >= 2 && m_imageIndex <= numChildObject)
      {
         if (m_imageContainer.ChildObjects[m_imageIndex - 2] is DocOleObject)
         {
            if (m_imageContainer.ChildObjects[m_imageIndex - 1] is FieldMark)
            {
               m_imageContainer.ChildObjects.RemoveAt(m_imageIndex - 1);
            }
            m_imageContainer.ChildObjects.RemoveAt(m_imageIndex - 2);
         }
      }

      // Spire requires bitmaps to be in Format32bppArgb 
      System.Drawing.Image image;
      // Copying into a new Bitmap gives a 32bpp ARGB image that does not depend on the file, so
      // disposing the loaded bitmap releases the file.
      using (var bmp = new System.Drawing.Bitmap(m_data.ImagePath))
      {
         image = new System.Drawing.Bitmap(bmp);
      }

      Paragraph par = (Paragraph)m_imageContainer;
      DocPicture pic = par.AppendPicture(image);
      // Fit picture to format of image placeholder
      pic.TextWrappingStyle = TextWrappingStyle.Inline;
      pic.VerticalOrigin = m_picture.VerticalOrigin;
      pic.VerticalPosition = m_picture.VerticalPosition;
      pic.HorizontalOrigin = m_picture.HorizontalOrigin;
      pic.HorizontalPosition = m_picture.HorizontalPosition;
      pic.DistanceLeft = m_picture.DistanceLeft;
      pic.DistanceTop = m_picture.DistanceTop;
      pic.TextWrappingStyle = m_picture.TextWrappingStyle;
      pic.TextWrappingType = m_picture.TextWrappingType;
      pic.IsUnderText = m_picture.IsUnderText;
      ResizePicture(pic, m_picture);
   }

   /// <summary>
   /// Parses only codes that ReportData.IsCodeNumeric accepts. On success, each . becomes the
   /// current culture's decimal separator, so 3.14 prints as 3,14 under a comma-decimal culture. A
   /// false result makes the caller turn | into line breaks.
   /// </summary>
   bool FormatNumeric(ref string value, string code)
   {
      bool isNumeric = false;
      double val = 0;

      if (code != null && ReportData.IsCodeNumeric(code))
      {
         isNumeric = double.TryParse(value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out val);
         if (isNumeric)
         {
            string sep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            value = value.Replace(".", sep);
         }
      }
      return isNumeric;
   }

   /// <summary>
   /// Fits the image into the placeholder's box while keeping the image's aspect ratio. A 200x100
   /// box with a square image gives width 100 and height 100; a 300x100 image (ratio 3) keeps width
   /// 200 and gets height 200/3, about 66.7. With a zero height on either side, the box size is
   /// used unchanged.
   /// </summary>
   void ResizePicture(DocPicture pic, DocPicture tpl)
   {
      float width = tpl.Width;
      float height = tpl.Height;
      if (pic.Height > 0 && tpl.Height > 0)
      {
         double aspectRatioP = pic.Width / pic.Height;
         double aspectRatioT = tpl.Width / tpl.Height;
         if (tpl.Width > tpl.Height)
         {
            if (aspectRatioP < aspectRatioT)
               width = height * (float)aspectRatioP;
            else
               height = width / (float)aspectRatioP;
         }
         else
         {
            if (aspectRatioP < aspectRatioT)
               width = height * (float)aspectRatioP;
            else
               height = width / (float)aspectRatioP;
         }
      }
      pic.Width = width;
      pic.Height = height;
   }

   /// <summary>
   /// Writes only .doc, .docx and .pdf, although LoadTemplate also reads .rtf and .xps; any other
   /// extension throws before Close, leaving the template for Dispose.
   /// </summary>
   void SaveReport(string documentPath)
   {
      Logger.Log(LogSeverity.info, "Saving report to file '{0}'", documentPath);

      string ext = Path.GetExtension(documentPath).ToLower();
      switch (ext)
      {
         case ".doc":
            m_template.SaveToFile(documentPath, FileFormat.Doc);
            break;
         case ".docx":
            m_template.SaveToFile(documentPath, FileFormat.Docx);
            break;
         case ".pdf":
            var toPdfParameter = new ToPdfParameterList();
            m_template.SaveToFile(documentPath, toPdfParameter);
            break;
         default:
            throw new ArgumentException("Unsupported output file type: " + ext);
      }

      m_template.Close();
      m_template = null;
   }
}

}

// Stand-in for the C1.C1PrintDocument library (not available here): writes the pages' text and
// tables as HTML.
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;

namespace C1.C1PrintDocument.Export
{
    public class HtmlExporter
    {
        public enum LinksLocations { Top, Bottom, Both }

        public string OutputFileName { get; set; }
        public bool ShowOptions { get; set; }
        public bool PreviewInBrowser { get; set; }
        public bool GeneratePageLinks { get; set; }
        public bool PagePerFile { get; set; }
        public string ExportNavBar { get; set; }
        public LinksLocations LinksLocation { get; set; }
        public C1PrintDocument Document { get; set; }

        public void Export()
        {
            int count = Document.Pages.Count;
            string baseName = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(OutputFileName)), Path.GetFileNameWithoutExtension(OutputFileName));
            StringBuilder html = Start();
            for (int i = 0; i < count; i++)
            {
                if (PagePerFile && i > 0) html = Start();
                if (PagePerFile || i == 0) Links(html, baseName, count, LinksLocations.Top);
                html.AppendFormat("<div class=\"page\" id=\"page{0}\">\n", i + 1);
                foreach (PageItem item in Document.Pages[i].Items.OrderBy(x => x.Bounds.Top).ThenBy(x => x.Bounds.Left))
                {
                    string part = item.Html(i + 1, count);
                    if (part != null) html.Append(part).Append('\n');
                }
                html.Append("</div>\n");
                if (!PagePerFile && i < count - 1) continue;
                Links(html, baseName, count, LinksLocations.Bottom);
                File.WriteAllText(PagePerFile ? FileName(baseName, i) : OutputFileName, html.Append("</body></html>\n").ToString());
            }
            if (count == 0) File.WriteAllText(OutputFileName, html.Append("</body></html>\n").ToString());
            if (PreviewInBrowser)
                try { Process.Start(Path.GetFullPath(OutputFileName)); } catch (System.Exception) { }
        }

        /// <summary>Links to every page (their files, or their places in the one file) where LinksLocation asks for them.</summary>
        void Links(StringBuilder html, string baseName, int count, LinksLocations where)
        {
            if (!GeneratePageLinks || (LinksLocation != where && LinksLocation != LinksLocations.Both)) return;
            html.Append("<p>");
            for (int k = 0; k < count; k++)
                html.AppendFormat("<a href=\"{0}\">{1}</a> ", PagePerFile ? Path.GetFileName(FileName(baseName, k)) : "#page" + (k + 1), k + 1);
            html.Append("</p>\n");
        }

        string FileName(string baseName, int page)
        {
            return page == 0 ? Path.GetFullPath(OutputFileName) : baseName + "_" + (page + 1) + Path.GetExtension(OutputFileName);
        }

        StringBuilder Start()
        {
            return new StringBuilder("<html><head><meta charset=\"utf-8\"><title>")
                .Append(System.Net.WebUtility.HtmlEncode(Document.DocumentName ?? "")).Append("</title></head><body>\n");
        }
    }
}

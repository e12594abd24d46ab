namespace ProductWebApp.Tests {
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Net;
    using System.Net.Http;
    using System.Text;
    using System.Text.RegularExpressions;

    // Sends what a browser sends to the served pages: a GET, then postbacks of the page's form
    // (hidden fields, text boxes, selected options) with the clicked button or link button.
    public class Browser {
        private readonly HttpClient http = new HttpClient();
        private string url;
        public string Page;

        public string Get(string path) {
            url = "http://localhost/ProductWebApp/" + path;
            return Page = http.GetStringAsync(url).Result;
        }

        // The grid row (<tr>) of the current page that holds the text.
        public string Row(string text) {
            return Regex.Matches(Page, "<tr.*?</tr>", RegexOptions.Singleline).Cast<Match>()
                .Select(m => m.Value).First(r => r.Contains(text));
        }

        // Names of the text boxes in that row, in page order.
        public string[] TextBoxes(string text) {
            return Regex.Matches(Row(text), "<input[^>]*type=\"text\"[^>]*>").Cast<Match>()
                .Select(m => Attr(m.Value, "name")).ToArray();
        }

        // Clicks the link button showing linkText in the row that holds rowText.
        public string Click(string rowText, string linkText, params string[] fields) {
            string a = Regex.Matches(Row(rowText), "<a[^>]*>" + linkText + "</a>").Cast<Match>().First().Value;
            string target = Regex.Match(WebUtility.HtmlDecode(a), "__doPostBack\\('([^']*)'").Groups[1].Value;
            return Post(new[] { "__EVENTTARGET", target }.Concat(fields).ToArray());
        }

        // Posts the form back with the given name/value pairs set over the page's own fields.
        public string Post(params string[] fields) {
            var form = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(Page, "<input[^>]*>")) {
                string type = Attr(m.Value, "type");
                if (type == "hidden" || type == "text") form[Attr(m.Value, "name")] = Attr(m.Value, "value");
            }
            foreach (Match m in Regex.Matches(Page, "<select[^>]*name=\"([^\"]*)\".*?</select>", RegexOptions.Singleline)) {
                Match o = Regex.Match(m.Value, "<option selected=\"selected\" value=\"([^\"]*)\"");
                if (!o.Success) o = Regex.Match(m.Value, "<option value=\"([^\"]*)\"");
                form[WebUtility.HtmlDecode(m.Groups[1].Value)] = WebUtility.HtmlDecode(o.Groups[1].Value);
            }
            for (int i = 0; i < fields.Length; i += 2) form[fields[i]] = fields[i + 1];
            string body = string.Join("&", form.Select(f => WebUtility.UrlEncode(f.Key) + "=" + WebUtility.UrlEncode(f.Value)));
            var response = http.PostAsync(url, new StringContent(body, Encoding.UTF8, "application/x-www-form-urlencoded")).Result;
            return Page = response.Content.ReadAsStringAsync().Result;
        }

        private static string Attr(string tag, string name) {
            return WebUtility.HtmlDecode(Regex.Match(tag, " " + name + "=\"([^\"]*)\"").Groups[1].Value);
        }
    }
}

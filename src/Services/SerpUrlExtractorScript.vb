' Builds the browser-side SERP extraction and the parsing around it. BuildExtractionScript
' produces a self-invoking JavaScript snippet that returns a JSON string, and ParseScriptResult
' turns that string into a SerpExtractionResponse whose entries feed ResolveItemsAsync.
' BuildGoogleSearchUrl, IsGoogleSearchResultUrl and ExtractSearchQuery build and recognise the
' search page URL. ParseManualUrlList offers a typed-in alternative that yields the same ranked
' entry shape.
Imports System.Collections.Generic
Imports System.Web.Script.Serialization

Namespace Services

    ''' <summary>
    ''' SERP(Google)の見出しリンクURLを抽出するJavaScriptの生成・結果パース・URL整形を行うモジュール。
    ''' </summary>
    ''' <remarks>
    ''' 抽出対象は見出しリンク（h3の祖先アンカー）。
    ''' 広告・関連質問・フッターなど、有機検索結果に含まれない要素は除外する。
    ''' Google内部遷移(/url?q=, /goto?)は解決対象としてマークし、実際の解決は呼び出し側で行う。
    ''' </remarks>
    Public NotInheritable Class SerpUrlExtractorScript

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The script scans h3 elements under #search, else #rso, else the body, taking each
        ''' heading's enclosing link or else the first link in its parent. It skips a link when an
        ''' ancestor within 12 levels matches the ad or non-organic selectors, or, at depths 2 to 7,
        ''' holds a visible leaf span or div whose whole text is a sponsor label, checking at most
        ''' 40 such elements per level.
        ''' </summary>
        Public Shared Function BuildExtractionScript(ByVal maxCount As Integer) As String
            ' Asks the script for five more headings than requested, capped at 30 and at least 1:
            ' maxCount 10 gives 15, 40 gives 30, and -10 gives 1, which leaves spare candidates
            ' when ResolveItemsAsync drops entries.
            Dim limit As Integer = Math.Max(1, Math.Min(30, maxCount + 5))

            ' A /sorry path, a CAPTCHA form or a reCAPTCHA frame returns isCaptcha with no items.
            ' Google /url and /goto links are unwrapped when q or url holds an absolute http(s)
            ' URL; otherwise the Google link is returned with redirect true. Other links must be
            ' http(s) on a non-Google, unblocked host; they lose their fragment and are
            ' deduplicated by their lowercased URL without trailing slashes.
            Return "(function(maxCount) {
  'use strict';
  var currentUrl = window.location.href || '';
  var isCaptcha = (window.location.pathname && window.location.pathname.indexOf('/sorry') !== -1) ||
                  !!document.querySelector('#captcha-form, form[action*=""sorry""], iframe[src*=""recaptcha""]');
  if (isCaptcha) {
    return JSON.stringify({ currentUrl: currentUrl, isCaptcha: true, items: [] });
  }
  var blockedHostPattern = /(^|\.)(google\.com|google\.co\.jp|googleadservices\.com|doubleclick\.net|googleusercontent\.com|gstatic\.com|googlesyndication\.com|googleapis\.com|youtube\.com\/redirect)$/i;
  var adSelectors = '#tads, #tadsb, #bottomads, #rhs, [data-text-ad], .uEierd, .commercial-unit-desktop-top, .commercial-unit-desktop-rhs, [aria-label=""広告""], [aria-label=""Ads""]';
  var nonOrganicSelectors = '.related-question-pair, [jsname=""yEVEwb""], g-accordion-expander, g-scrolling-carousel, [data-initq], footer, #foot, #botstuff, #topstuff';
  function isAdBadgeText(text) {
    if (!text) return false;
    var t = text.trim();
    return t === 'スポンサー' || t === '広告' || t === 'Sponsored' || t === 'Ad' || t === 'Ads';
  }
  function hasSponsorAncestor(el, stopRoot) {
    var cur = el;
    var depth = 0;
    while (cur && cur !== stopRoot && cur !== document.body && depth < 12) {
      if (cur.matches && (cur.matches(adSelectors) || cur.matches(nonOrganicSelectors))) {
        return true;
      }
      if (depth >= 2 && depth <= 7 && cur.querySelectorAll) {
        var badges = cur.querySelectorAll('span, div');
        for (var b = 0; b < badges.length && b < 40; b++) {
          var badge = badges[b];
          if (badge.children.length === 0 && isAdBadgeText(badge.textContent)) {
            var rect = badge.getBoundingClientRect ? badge.getBoundingClientRect() : null;
            if (!rect || (rect.width > 0 && rect.height > 0)) {
              return true;
            }
          }
        }
      }
      cur = cur.parentElement;
      depth++;
    }
    return false;
  }
  function normalizeHref(rawHref) {
    if (!rawHref) return null;
    try {
      var u = new URL(rawHref, window.location.origin);
      var linkHost = (u.hostname || '').toLowerCase();
      if (linkHost.indexOf('google.') !== -1 && (u.pathname === '/url' || u.pathname === '/goto')) {
        var q = u.searchParams.get('q') || u.searchParams.get('url') || '';
        if (/^https?:\/\//i.test(q)) {
          u = new URL(q);
        } else {
          return { url: u.toString(), redirect: true };
        }
      }
      if (u.protocol !== 'http:' && u.protocol !== 'https:') return null;
      var host = (u.hostname || '').toLowerCase();
      if (!host || blockedHostPattern.test(host)) return null;
      if (host.indexOf('.google.') !== -1 || host.startsWith('google.')) return null;
      u.hash = '';
      return { url: u.toString(), redirect: false };
    } catch (e) {
      return null;
    }
  }
  var root = document.querySelector('#search') || document.querySelector('#rso') || document.body;
  var items = [];
  var seen = Object.create(null);
  if (root) {
    var h3List = root.querySelectorAll('h3');
    for (var i = 0; i < h3List.length; i++) {
      if (items.length >= maxCount) break;
      var h3 = h3List[i];
      var anchor = h3.closest('a[href]');
      if (!anchor && h3.parentElement) {
        anchor = h3.parentElement.querySelector('a[href]');
      }
      if (!anchor) continue;
      if (hasSponsorAncestor(anchor, root)) continue;
      var normalized = normalizeHref(anchor.getAttribute('href') || anchor.href);
      if (!normalized) continue;
      var dedupKey = normalized.url.toLowerCase().replace(/\/+$/, '');
      if (seen[dedupKey]) continue;
      seen[dedupKey] = true;
      var titleText = (h3.textContent || '').replace(/\s+/g, ' ').trim();
      items.push({ rank: items.length + 1, url: normalized.url, title: titleText, redirect: normalized.redirect });
    }
  }
  return JSON.stringify({ currentUrl: currentUrl, isCaptcha: false, items: items });
})(" & limit.ToString() & ");"
        End Function

        Public Shared Function ParseScriptResult(ByVal rawScriptJson As String) As SerpExtractionResponse
            Dim response As New SerpExtractionResponse()
            ' A blank input or the literal null, which is what comes back when the script yields
            ' nothing, gives an empty response rather than an error.
            If String.IsNullOrWhiteSpace(rawScriptJson) OrElse String.Equals(rawScriptJson, "null", StringComparison.OrdinalIgnoreCase) Then
                Return response
            End If

            Dim serializer As New JavaScriptSerializer()
            ' Raises the deserializer's input size limit so that a large result string is
            ' accepted.
            serializer.MaxJsonLength = 4194304

            Dim innerJson As String = rawScriptJson
            ' When the host returns the script's string value as a quoted JSON string literal,
            ' this first pass unescapes it to the inner JSON text; unquoted input is parsed as it
            ' is.
            If rawScriptJson.StartsWith("""", StringComparison.Ordinal) AndAlso rawScriptJson.EndsWith("""", StringComparison.Ordinal) Then
                innerJson = serializer.Deserialize(Of String)(rawScriptJson)
            End If

            If String.IsNullOrWhiteSpace(innerJson) Then
                Return response
            End If

            ' JavaScriptSerializer maps JSON objects to Dictionary(Of String, Object) and arrays
            ' to Object(), so anything but a top-level object returns an empty response here.
            Dim deserialized = TryCast(serializer.DeserializeObject(innerJson), Dictionary(Of String, Object))
            If deserialized Is Nothing Then
                Return response
            End If

            ' Missing or null fields leave the defaults, an empty URL and IsCaptcha False.
            If deserialized.ContainsKey("currentUrl") AndAlso deserialized("currentUrl") IsNot Nothing Then response.CurrentUrl = CStr(deserialized("currentUrl"))
            If deserialized.ContainsKey("isCaptcha") AndAlso deserialized("isCaptcha") IsNot Nothing Then response.IsCaptcha = Convert.ToBoolean(deserialized("isCaptcha"))

            If deserialized.ContainsKey("items") AndAlso TypeOf deserialized("items") Is Object() Then
                Dim itemArray = DirectCast(deserialized("items"), Object())
                ' Ranks are reassigned here and the script's own rank field is ignored; blank URLs
                ' are skipped without using a rank, so three items whose second URL is blank get
                ' ranks 1 and 2.
                Dim rankCounter As Integer = 1
                For Each element In itemArray
                    Dim itemDict = TryCast(element, Dictionary(Of String, Object))
                    If itemDict Is Nothing Then Continue For

                    Dim url As String = If(itemDict.ContainsKey("url") AndAlso itemDict("url") IsNot Nothing, CStr(itemDict("url")), String.Empty)
                    Dim title As String = If(itemDict.ContainsKey("title") AndAlso itemDict("title") IsNot Nothing, CStr(itemDict("title")), String.Empty)
                    ' The redirect flag is True only when the key is present, its value is
                    ' non-null and it converts to True.
                    Dim redirect As Boolean = itemDict.ContainsKey("redirect") AndAlso itemDict("redirect") IsNot Nothing AndAlso Convert.ToBoolean(itemDict("redirect"))

                    If Not String.IsNullOrWhiteSpace(url) Then
                        response.Items.Add(New ExtractedSerpUrl() With {
                            .Rank = rankCounter,
                            .Url = url.Trim(),
                            .Title = title.Trim(),
                            .IsGoogleRedirect = redirect
                        })
                        rankCounter += 1
                    End If
                Next
            End If

            Return response
        End Function

        Public Shared Function BuildGoogleSearchUrl(ByVal keyword As String) As String
            ' A null keyword becomes empty, then the keyword is trimmed and URL-encoded, so " vb
            ' net " becomes q=vb+net.
            Dim encoded As String = System.Web.HttpUtility.UrlEncode((If(keyword, String.Empty)).Trim())
            ' The host and the hl, gl and pws parameters are fixed, whatever the keyword.
            Return $"https://www.google.co.jp/search?q={encoded}&hl=ja&gl=jp&pws=0"
        End Function

        Public Shared Function IsGoogleSearchResultUrl(ByVal url As String) As Boolean
            Dim parsedUri As Uri = Nothing
            If String.IsNullOrWhiteSpace(url) OrElse Not Uri.TryCreate(url, UriKind.Absolute, parsedUri) Then
                Return False
            End If
            Dim host As String = parsedUri.Host.ToLowerInvariant()
            Dim isGoogleHost As Boolean = host.StartsWith("google.", StringComparison.Ordinal) OrElse host.Contains(".google.")
            Return isGoogleHost AndAlso String.Equals(parsedUri.AbsolutePath, "/search", StringComparison.OrdinalIgnoreCase)
        End Function

        Public Shared Function ExtractSearchQuery(ByVal serpUrl As String) As String
            Dim parsedUri As Uri = Nothing
            If String.IsNullOrWhiteSpace(serpUrl) OrElse Not Uri.TryCreate(serpUrl, UriKind.Absolute, parsedUri) Then
                Return String.Empty
            End If

            Try
                ' ParseQueryString decodes the value, so q=vb+net yields "vb net"; a missing q, or
                ' any exception while parsing, gives an empty string.
                Return (If(System.Web.HttpUtility.ParseQueryString(parsedUri.Query).Get("q"), String.Empty)).Trim()
            Catch
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Each line that is an absolute http(s) URL becomes an entry with an empty title, numbered
        ''' in order of first appearance.
        ''' </summary>
        Public Shared Function ParseManualUrlList(ByVal rawText As String, ByRef invalidLineCount As Integer) As List(Of ExtractedSerpUrl)
            Dim result As New List(Of ExtractedSerpUrl)()
            invalidLineCount = 0
            If String.IsNullOrWhiteSpace(rawText) Then Return result

            Dim dedupKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            ' CRLF and lone CR become LF before splitting, so text from any platform splits into
            ' the same lines; empty lines are discarded by the split.
            Dim lines As String() = rawText.Replace(ControlChars.CrLf, ControlChars.Lf).Replace(ControlChars.Cr, ControlChars.Lf) _
                .Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)

            Dim rankCounter As Integer = 1
            For Each rawLine As String In lines
                Dim line As String = rawLine.Trim()
                ' Lines that are only whitespace, and lines starting with #, are skipped without
                ' counting as invalid.
                If String.IsNullOrEmpty(line) OrElse line.StartsWith("#", StringComparison.Ordinal) Then Continue For

                Dim parsedUri As Uri = Nothing
                If Uri.TryCreate(line, UriKind.Absolute, parsedUri) AndAlso
                   (String.Equals(parsedUri.Scheme, Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) OrElse
                    String.Equals(parsedUri.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase)) Then
                    Dim absoluteUrl As String = parsedUri.AbsoluteUri
                    ' Duplicates are compared case-insensitively after trailing slashes are
                    ' trimmed from the normalized URI; they are skipped without using a rank and
                    ' without counting as invalid.
                    Dim dedupKey As String = absoluteUrl.TrimEnd("/"c)
                    If Not dedupKeys.Add(dedupKey) Then Continue For

                    result.Add(New ExtractedSerpUrl() With {
                        .Rank = rankCounter,
                        .Url = absoluteUrl,
                        .Title = String.Empty
                    })
                    rankCounter += 1
                Else
                    invalidLineCount += 1
                End If
            Next

            Return result
        End Function

    End Class

End Namespace

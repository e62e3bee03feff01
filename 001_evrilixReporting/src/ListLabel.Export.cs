/*
 * Translates export settings between enum values and the string forms used elsewhere, and holds
 * the settings for one export run. ExportEnumHelper has four independent switch-based lookups:
 * option enum to dotted option key, target enum to target identifier, target enum to file
 * extension, and target identifier back to target enum. Parsing accepts every identifier that
 * GetString emits, but the round trip is lossy for Xlsx. ExportConfiguration is a property bag
 * whose constructors choose the output (file path or stream) and the project source (file name or
 * stream), leave the other side null, and always set BoxType, ProjectType and ExportOptions.
 */
using System.IO;

namespace evrilix.Reporting
{
    /// <summary>
    ///     Helper class with the converions functions between the export enum
    ///     types.
    /// </summary>
    public static class ExportEnumHelper
    {
        #region Public Methods

        /// <summary>
        ///     convert's the member of the LlExportOption enumeration into a
        ///     string.
        /// </summary>
        /// <param name="exportOption">
        ///     the export option to convert
        /// </param>
        /// <returns>
        ///     the string for this export option, or an empty string for an
        ///     unknown option.
        /// </returns>
        internal static string GetExportOptionString(LlExportOption exportOption)
        {
            // Each case returns a fixed literal, so a key's spelling and casing do not come from
            // the enum member name and must be kept exactly. Keys are dot-separated paths whose
            // first segment names a format or area, such as Export, PDF or XLS. Members with no
            // case fall to the default and yield an empty string, so callers must check for that
            // result.
            switch (exportOption)
            {
                // Options under the Export prefix apply to the export as a whole rather than to
                // one output format: target file, path, quiet mode, result display and mailing.
                case LlExportOption.ExportFile:
                    return "Export.File";
                case LlExportOption.ExportPath:
                    return "Export.Path";
                case LlExportOption.ExportAllInOneFile:
                    return "Export.AllInOneFile";
                case LlExportOption.ExportTarget:
                    return "Export.Target";
                case LlExportOption.ExportQuiet:
                    return "Export.Quiet";
                case LlExportOption.ExportShowResult:
                    return "Export.ShowResult";
                case LlExportOption.ExportShowResultAvailable:
                    return "Export.ShowResultAvailable";
                case LlExportOption.ExportSendAsMail:
                    return "Export.SendAsMail";
                case LlExportOption.ExportSendAsMailAvailable:
                    return "Export.SendAsMailAvailable";
                case LlExportOption.ExportMailBody:
                    return "Export.Mail.Body";
                // Unlike Export.Mail.Body, this key carries a content type after a colon, so the
                // HTML and plain-text bodies are two distinct keys that differ only in that
                // suffix.
                case LlExportOption.ExportMailHtmlBody:
                    return "Export.Mail.Body:text/html";
                case LlExportOption.ExportMailSecureConnection:
                    return "Export.Mail.SecureConnection";
                case LlExportOption.ExportMailAttachmentList:
                    return "Export.Mail.AttachmentList";
                // The SMTP connection settings sit one level deeper, under Export.Mail.SMTP, with
                // the setting name as the last segment.
                case LlExportOption.ExportMailSmtpServerTimeOut:
                    return "Export.Mail.SMTP.ServerTimeOut";
                case LlExportOption.ExportMailSmtpServerAddress:
                    return "Export.Mail.SMTP.ServerAddress";
                case LlExportOption.ExportMailSmtpServerPort:
                    return "Export.Mail.SMTP.ServerPort";
                case LlExportOption.ExportMailSmtpUser:
                    return "Export.Mail.SMTP.User";
                case LlExportOption.ExportMailSmtpPassword:
                    return "Export.Mail.SMTP.Password";
                case LlExportOption.ExportMailSmtpProxyType:
                    return "Export.Mail.SMTP.ProxyType";
                case LlExportOption.ExportMailSmtpProxyAddress:
                    return "Export.Mail.SMTP.ProxyAddress";
                case LlExportOption.ExportMailSmtpProxyPort:
                    return "Export.Mail.SMTP.ProxyPort";
                case LlExportOption.ExportMailSmtpProxyUser:
                    return "Export.Mail.SMTP.ProxyUser";
                case LlExportOption.ExportMailSmtpProxyPassword:
                    return "Export.Mail.SMTP.ProxyPassword";
                case LlExportOption.ExportMailSmtpSenderAddress:
                    return "Export.Mail.SMTP.SenderAddress";
                case LlExportOption.ExportMailSmtpSenderName:
                    return "Export.Mail.SMTP.SenderName";
                case LlExportOption.ExportMailSmtpReplyTo:
                    return "Export.Mail.SMTP.ReplyTo";
                // ExportMailSmtpFrom and ExportMailFrom both map to "Export.Mail.From" with no
                // SMTP segment, so the two members produce identical keys and cannot be told apart
                // from the string.
                case LlExportOption.ExportMailSmtpFrom:
                    return "Export.Mail.From";
                case LlExportOption.ExportMailFrom:
                    return "Export.Mail.From";
                // The key keeps POP and SMTP in upper case ("POPBeforeSMTP"), which does not match
                // the enum's casing.
                case LlExportOption.ExportMailSmtpPopBeforeSmtp:
                    return "Export.Mail.SMTP.POPBeforeSMTP";
                case LlExportOption.ExportMailSmtpServerUser:
                    return "Export.Mail.SMTP.ServerUser";
                case LlExportOption.ExportMailSmtpServerPassword:
                    return "Export.Mail.SMTP.ServerPassword";
                case LlExportOption.ExportMailTo:
                    return "Export.Mail.To";
                case LlExportOption.ExportMailCc:
                    return "Export.Mail.CC";
                case LlExportOption.ExportMailBcc:
                    return "Export.Mail.BCC";
                case LlExportOption.ExportMailProvider:
                    return "Export.Mail.Provider";
                case LlExportOption.ExportMailSubject:
                    return "Export.Mail.Subject";
                case LlExportOption.ExportMailShowDialog:
                    return "Export.Mail.ShowDialog";
                case LlExportOption.ExportMailSendResultAs:
                    return "Export.Mail.SendResultAs";
                // Here "ZIP" is upper case in the key even though the enum members spell it Zip,
                // so these keys cannot be built from the member names.
                case LlExportOption.ExportSaveAsZip:
                    return "Export.SaveAsZIP";
                case LlExportOption.ExportSaveAsZipAvailable:
                    return "Export.SaveAsZIPAvailable";
                case LlExportOption.ExportZipFile:
                    return "Export.ZIPFile";
                case LlExportOption.ExportZipPath:
                    return "Export.ZIPPath";
                case LlExportOption.ExportOnlyTableData:
                    return "Export.OnlyTableData";
                case LlExportOption.ExportInfinitePage:
                    return "Export.InfinitePage";
                // The signing keys pair a flag with an Available variant, like ShowResult and
                // SendAsMail above, and add the provider, its option and the format.
                case LlExportOption.ExportSignResult:
                    return "Export.SignResult";
                case LlExportOption.ExportSignResultAvailable:
                    return "Export.SignResultAvailable";
                case LlExportOption.ExportSignatureProvider:
                    return "Export.SignatureProvider";
                case LlExportOption.ExportSignatureProviderOption:
                    return "Export.SignatureProvider.Option";
                case LlExportOption.ExportSignatureFormat:
                    return "Export.SignatureFormat";
                // Image export keys use the Picture prefix. The casing is mixed: "JpegEncoding"
                // here, but "JPEGQuality" two cases below.
                case LlExportOption.PictureJpegEncoding:
                    return "Picture.JpegEncoding";
                case LlExportOption.PictureFormat:
                    return "Picture.Format";
                case LlExportOption.PictureJpegQuality:
                    return "Picture.JPEGQuality";
                case LlExportOption.PictureBitsPerPixel:
                    return "Picture.BitsPerPixel";
                case LlExportOption.PictureCropFile:
                    return "Picture.CropFile";
                case LlExportOption.PictureCropFrameWidth:
                    return "Picture.CropFrameWidth";
                // UsePosFrame and Resolution further down have no prefix segment and are
                // single-word keys.
                case LlExportOption.UsePosFrame:
                    return "UsePosFrame";
                // Verbosity keys go more than two levels deep for sub-elements: Text, RTF and
                // Table each have a Frames child, and Table also has Cell.
                case LlExportOption.VerbosityRectangle:
                    return "Verbosity.Rectangle";
                case LlExportOption.VerbosityBarcode:
                    return "Verbosity.Barcode";
                case LlExportOption.VerbosityDrawing:
                    return "Verbosity.Drawing";
                case LlExportOption.VerbosityEllipse:
                    return "Verbosity.Ellipse";
                case LlExportOption.VerbosityLine:
                    return "Verbosity.Line";
                case LlExportOption.VerbosityText:
                    return "Verbosity.Text";
                case LlExportOption.VerbosityTextFrames:
                    return "Verbosity.Text.Frames";
                case LlExportOption.VerbosityRtf:
                    return "Verbosity.RTF";
                case LlExportOption.VerbosityRtfFrames:
                    return "Verbosity.RTF.Frames";
                case LlExportOption.VerbosityTable:
                    return "Verbosity.Table";
                case LlExportOption.VerbosityTableCell:
                    return "Verbosity.Table.Cell";
                case LlExportOption.VerbosityTableFrames:
                    return "Verbosity.Table.Frames";
                case LlExportOption.VerbosityLLXObject:
                    return "Verbosity.LLXObject";
                case LlExportOption.VerbosityLLXObjectHtmlObject:
                    return "Verbosity.LLXObject.HTMLObj";
                case LlExportOption.HtmlTitle:
                    return "HTML.Title";
                case LlExportOption.HtmlFormHeader:
                    return "HTML.FormHeader";
                case LlExportOption.HtmlFormFooter:
                    return "HTML.FormFooter";
                // The two Layouter keys map to percentage-based layout and a fixed page height.
                case LlExportOption.LayouterPercentaged:
                    return "Layouter.Percentaged";
                case LlExportOption.LayouterFixedPageHeight:
                    return "Layouter.FixedPageHeight";
                // The PDF keys cover document metadata, then encryption flags, passwords, fonts,
                // attachments and conformance.
                case LlExportOption.PdfTitle:
                    return "PDF.Title";
                case LlExportOption.PdfSubject:
                    return "PDF.Subject";
                case LlExportOption.PdfKeywords:
                    return "PDF.Keywords";
                case LlExportOption.PdfAuthor:
                    return "PDF.Author";
                case LlExportOption.PdfCreator:
                    return "PDF.Creator";
                // The encryption options form their own PDF.Encryption sub-group, while the owner
                // and user passwords that follow stay directly under PDF.
                case LlExportOption.PdfEncryptionEncryptFile:
                    return "PDF.Encryption.EncryptFile";
                case LlExportOption.PdfEncryptionEnablePrinting:
                    return "PDF.Encryption.EnablePrinting";
                case LlExportOption.PdfEncryptionEnableChanging:
                    return "PDF.Encryption.EnableChanging";
                case LlExportOption.PdfEncryptionEnableCopying:
                    return "PDF.Encryption.EnableCopying";
                case LlExportOption.PdfEncryptionEnableFillingForms:
                    return "PDF.Encryption.EnableFillingForms";
                case LlExportOption.PdfEncryptionEnableAnnotating:
                    return "PDF.Encryption.EnableAnnotating";
                case LlExportOption.PdfOwnerPassword:
                    return "PDF.OwnerPassword";
                case LlExportOption.PdfUserPassword:
                    return "PDF.UserPassword";
                case LlExportOption.PdfExcludedFonts:
                    return "PDF.ExcludedFonts";
                case LlExportOption.PdfFileAttachments:
                    return "PDF.FileAttachments";
                case LlExportOption.PdfConformance:
                    return "PDF.Conformance";
                // This key has no prefix; see UsePosFrame above.
                case LlExportOption.Resolution:
                    return "Resolution";
                // TXT keys control plain-text output: the frame and separator characters, which
                // lines to skip and the character set.
                case LlExportOption.TxtFrameChar:
                    return "TXT.FrameChar";
                case LlExportOption.TxtSeparatorChar:
                    return "TXT.SeparatorChar";
                case LlExportOption.TxtIgnoreGroupLines:
                    return "TXT.IgnoreGroupLines";
                case LlExportOption.TxtIgnoreHeaderFooterLines:
                    return "TXT.IgnoreHeaderFooterLines";
                case LlExportOption.TxtCharset:
                    return "TXT.Charset";
                // The TTY keys cover the emulation, destination, default file name and paper
                // advance.
                case LlExportOption.TtyEmulation:
                    return "TTY.Emulation";
                case LlExportOption.TtyDestination:
                    return "TTY.Destination";
                case LlExportOption.TtyDefaultFilename:
                    return "TTY.DefaultFilename";
                case LlExportOption.TtyAdvanceAfterPrint:
                    return "TTY.AdvanceAfterPrint";
                case LlExportOption.TiffCompressionType:
                    return "TIFF.CompressionType";
                case LlExportOption.TiffCompressionQuality:
                    return "TIFF.CompressionQuality";
                // The XLS keys are shared by the Xls and Xlsx targets, since GetString maps both
                // to the "XLS" identifier.
                case LlExportOption.XlsFontScalingPercentage:
                    return "XLS.FontScalingPercentage";
                case LlExportOption.XlsPrintingZoom:
                    return "XLS.PrintingZoom";
                case LlExportOption.XlsIgnoreGroupLines:
                    return "XLS.IgnoreGroupLines";
                case LlExportOption.XlsIgnoreHeaderFooterLines:
                    return "XLS.IgnoreHeaderFooterLines";
                case LlExportOption.XlsIgnoreLineWrapForDataOnlyExport:
                    return "XLS.IgnoreLinewrapForDataOnlyExport";
                case LlExportOption.XlsConvertNumeric:
                    return "XLS.ConvertNumeric";
                case LlExportOption.XlsAllPagesOneSheet:
                    return "XLS.AllPagesOneSheet";
                case LlExportOption.XlsWorksheetName:
                    return "XLS.WorksheetName";
                case LlExportOption.XlsAutoFit:
                    return "XLS.AutoFit";
                case LlExportOption.XlsShowGridlines:
                    return "XLS.ShowGridlines";
                case LlExportOption.XmlTitle:
                    return "XML.Title";
                // These XHTML keys use an upper-case "CSS" segment, unlike the enum's Css.
                case LlExportOption.XhtmlUseAdvancedCss:
                    return "XHTML.UseAdvancedCSS";
                case LlExportOption.XhtmlToolbarType:
                    return "XHTML.ToolbarType";
                case LlExportOption.XhtmlTitle:
                    return "XHTML.Title";
                case LlExportOption.XhtmlUseSeparateCss:
                    return "XHTML.UseSeparateCSS";
                // The JQM keys include a CDN setting and several theme names for base, header and
                // divider.
                case LlExportOption.JqmTitle:
                    return "JQM.Title";
                case LlExportOption.JqmCDN:
                    return "JQM.CDN";
                case LlExportOption.JqmListDataFilter:
                    return "JQM.ListDataFilter";
                case LlExportOption.JqmUseDividerLines:
                    return "JQM.UseDividerLines";
                case LlExportOption.JqmBaseTheme:
                    return "JQM.BaseTheme";
                case LlExportOption.JqmHeaderTheme:
                    return "JQM.HeaderTheme";
                case LlExportOption.JqmDividerTheme:
                    return "JQM.DividerTheme";
                case LlExportOption.JqmColumnMode:
                    return "JQM.ColumnMode";
                case LlExportOption.DocxFontScalingPercentage:
                    return "DOCX.FontScalingPercentage";
                case LlExportOption.DocxLineSpacingPercentage:
                    return "DOCX.LineSpacingPercentage";
                case LlExportOption.DocxAllPagesOneFile:
                    return "DOCX.AllPagesOneFile";
                case LlExportOption.DocxCellScalingPercentageWidth:
                    return "DOCX.CellScalingPercentageWidth";
                case LlExportOption.DocxCellScalingPercentageHeight:
                    return "DOCX.CellScalingPercentageHeight";
                case LlExportOption.DocxFloatingTableMode:
                    return "DOCX.FloatingTableMode";
                case LlExportOption.SvgTitle:
                    return "SVG.Title";
                // This case sits apart from the other XLS keys. A switch does not depend on case
                // order, so new cases can go anywhere.
                case LlExportOption.XlsFileFormat:
                    return "XLS.FileFormat";
                // The ZUGFeRD keys stay under the PDF prefix and give the XML path, conformance
                // level and version.
                case LlExportOption.PdfZUGFeRDXmlPath:
                    return "PDF.ZUGFeRDXmlPath";
                case LlExportOption.PdfZUGFeRDConformanceLevel:
                    return "PDF.ZUGFeRDConformanceLevel";
                case LlExportOption.PdfZUGFeRDVersion:
                    return "PDF.ZUGFeRDVersion";
                case LlExportOption.PptxFontScalingPercentage:
                    return "PPTX.FontScalingPercentage";
                case LlExportOption.PptxAnimation:
                    return "PPTX.Animation";

                // The POP3 group mirrors the SMTP group (server address, port, user, password,
                // proxy), but under its own Export.Mail.POP3 prefix, so each protocol's settings
                // are separate keys.
                case LlExportOption.ExportMailPop3SocketTimeout:
                    return "Export.Mail.POP3.SocketTimeout";
                case LlExportOption.ExportMailPop3SenderDomain:
                    return "Export.Mail.POP3.SenderDomain";
                case LlExportOption.ExportMailPop3ServerPort:
                    return "Export.Mail.POP3.ServerPort";
                case LlExportOption.ExportMailPop3ServerAddress:
                    return "Export.Mail.POP3.ServerAddress";
                case LlExportOption.ExportMailPop3ServerUser:
                    return "Export.Mail.POP3.ServerUser";
                case LlExportOption.ExportMailPop3ServerPassword:
                    return "Export.Mail.POP3.ServerPassword";
                case LlExportOption.ExportMailPop3ProxyAddress:
                    return "Export.Mail.POP3.ProxyAddress";
                case LlExportOption.ExportMailPop3ProxyPort:
                    return "Export.Mail.POP3.ProxyPort";
                case LlExportOption.ExportMailPop3ProxyUser:
                    return "Export.Mail.POP3.ProxyUser";
                case LlExportOption.ExportMailPop3ProxyPassword:
                    return "Export.Mail.POP3.ProxyPassword";
                // The XMAPI keys have credential entries plus two behaviour flags: suppressing
                // logon failure and deleting after sending.
                case LlExportOption.ExportMailXmapiServerUser:
                    return "Export.Mail.XMAPI.ServerUser";
                case LlExportOption.ExportMailXmapiServerPassword:
                    return "Export.Mail.XMAPI.ServerPassword";
                case LlExportOption.ExportMailXmapiSuppressLogonFailure:
                    return "Export.Mail.XMAPI.SuppressLogonFailure";
                case LlExportOption.ExportMailXmapiDeleteAfterSend:
                    return "Export.Mail.XMAPI.DeleteAfterSend";
                case LlExportOption.ExportMailSignatureName:
                    return "Export.Mail.SignatureName";
                // JSON has a single key here, for indentation.
                case LlExportOption.JsonIndent:
                    return "JSON.Indent";
                // These DOCX keys hold document metadata, like the
                // PDF.Title/Subject/Keywords/Author group.
                case LlExportOption.DocxAuthor:
                    return "DOCX.Author";
                case LlExportOption.DocxTitle:
                    return "DOCX.Title";
                case LlExportOption.DocxKeywords:
                    return "DOCX.Keywords";
                case LlExportOption.DocxSubject:
                    return "DOCX.Subject";
                case LlExportOption.XhtmlFixedHeader:
                    return "XHTML.FixedHeader";
                case LlExportOption.XlsAutoFormula:
                    return "XLS.AutoFormula";
                // Sheet protection is a nested XLS.Protection group with a flag, a password and a
                // mode.
                case LlExportOption.XlsProtectionProtectSheets:
                    return "XLS.Protection.ProtectSheets";
                case LlExportOption.XlsProtectionProtectSheetsPassword:
                    return "XLS.Protection.ProtectSheetsPassword";
                case LlExportOption.XlsProtectionProtectSheetsMode:
                    return "XLS.Protection.ProtectSheetsMode";
                case LlExportOption.XlsHeaderContent:
                    return "XLS.HeaderContent";
                case LlExportOption.XlsHeaderMargin:
                    return "XLS.HeaderMargin";
                case LlExportOption.XlsFooterContent:
                    return "XLS.FooterContent";
                case LlExportOption.XlsFooterMargin:
                    return "XLS.FooterMargin";

                // The Graph mail keys cover the authentication type, client and tenant ids, scope,
                // redirect URI, secret key id and value, user credentials and a bearer token.
                case LlExportOption.ExportMailGraphAuthType:
                    return "Export.Mail.Graph.AuthType";
                case LlExportOption.ExportMailGraphClientId:
                    return "Export.Mail.Graph.ClientId";
                case LlExportOption.ExportMailGraphTenantId:
                    return "Export.Mail.Graph.TenantId";
                case LlExportOption.ExportMailGraphScope:
                    return "Export.Mail.Graph.Scope";
                case LlExportOption.ExportMailGraphRedirectUri:
                    return "Export.Mail.Graph.RedirectUri";
                case LlExportOption.ExportMailGraphSecretClientKeyId:
                    return "Export.Mail.Graph.SecretClientKeyId";
                case LlExportOption.ExportMailGraphSecretClientKeyValue:
                    return "Export.Mail.Graph.SecretClientKeyValue";
                case LlExportOption.ExportMailGraphUserName:
                    return "Export.Mail.Graph.UserName";
                case LlExportOption.ExportMailGraphUserObjectId:
                    return "Export.Mail.Graph.UserObjectId";
                case LlExportOption.ExportMailGraphUserPassword:
                    return "Export.Mail.Graph.UserPassword";
                case LlExportOption.ExportMailGraphBearerToken:
                    return "Export.Mail.Graph.BearerToken";
                // This OAuth2 token key sits under the SMTP prefix with an upper-case "OAUTH2"
                // segment, so it is separate from Export.Mail.Graph.BearerToken above.
                case LlExportOption.ExportMailSmtpOAuth2BearerToken:
                    return "Export.Mail.SMTP.OAUTH2.BearerToken";
                // Any enum value with no case, including a numeric value cast to the enum, ends
                // here and yields an empty string.
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        ///     convert the <c>LlExportTarget</c> enumeration into a string
        /// </summary>
        /// <param name="exportTarget">
        ///     the type to convert
        /// </param>
        /// <returns>
        ///     the qualifier that corresponds to the type, or an empty string
        ///     for an unknown type.
        /// </returns>
        public static string GetString(LlExportTarget exportTarget)
        {
            // The identifiers returned here are exactly the strings GetTargetFromString accepts,
            // so parsing them back finds a match for every non-empty result.
            switch (exportTarget)
            {
                case LlExportTarget.Pdf:
                    return "PDF";
                case LlExportTarget.Html:
                    return "HTML";
                case LlExportTarget.Rtf:
                    return "RTF";
                case LlExportTarget.Bitmap:
                    // The raster and vector image targets all share the PICTURE_ prefix followed
                    // by the format name.
                    return "PICTURE_BMP";
                case LlExportTarget.MetaFile:
                    return "PICTURE_EMF";
                case LlExportTarget.Tiff:
                    return "PICTURE_TIFF";
                case LlExportTarget.MultiTiff:
                    return "PICTURE_MULTITIFF";
                case LlExportTarget.Jpeg:
                    return "PICTURE_JPEG";
                case LlExportTarget.Png:
                    return "PICTURE_PNG";
                // Xls and Xlsx share the "XLS" identifier, so the round trip is lossy.
                // GetString(Xlsx) gives "XLS", and GetTargetFromString("XLS") returns Xls, not
                // Xlsx. Only GetExtensionFromExportTarget keeps the two apart.
                case LlExportTarget.Xls:
                case LlExportTarget.Xlsx:
                    return "XLS";
                case LlExportTarget.Docx:
                    return "DOCX";
                case LlExportTarget.Xps:
                    return "XPS";
                case LlExportTarget.Mhtml:
                    return "MHTML";
                case LlExportTarget.Xhtml:
                    return "XHTML";
                case LlExportTarget.Jqm:
                    return "JQM";
                case LlExportTarget.Xml:
                    return "XML";
                case LlExportTarget.Text:
                    return "TXT";
                case LlExportTarget.TextLayout:
                    return "TXT_LAYOUT";
                case LlExportTarget.Tty:
                    return "TTY";
                // The preview target uses the short identifier "PRV".
                case LlExportTarget.Preview:
                    return "PRV";
                case LlExportTarget.Svg:
                    return "SVG";
                case LlExportTarget.Pptx:
                    return "PPTX";
                case LlExportTarget.Json:
                    return "JSON";
                // An enum value with no case returns an empty string. Passing that to
                // GetTargetFromString throws, because it matches no case there.
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        ///     convert the <c>LlExportTarget</c> enumeration into a file extension
        /// </summary>
        /// <param name="exportTarget">
        ///     the export target
        /// </param>
        /// <returns>
        ///     the corresponding file extension
        /// </returns>
        public static string GetExtensionFromExportTarget(LlExportTarget exportTarget)
        {
            // The extensions carry no leading dot, so callers must add one when building a file
            // name: Pdf gives "pdf", which becomes "report.pdf". Several targets share an
            // extension, so this mapping cannot be reversed.
            switch (exportTarget)
            {
                case LlExportTarget.Pdf:
                    return "pdf";
                // Html, Xhtml and Jqm all produce the three-letter "htm", not "html".
                case LlExportTarget.Html:
                case LlExportTarget.Xhtml:
                case LlExportTarget.Jqm:
                    return "htm";
                case LlExportTarget.Rtf:
                    return "rtf";
                case LlExportTarget.Bitmap:
                    return "bmp";
                case LlExportTarget.MetaFile:
                    return "emf";
                // Single-page and multi-page TIFF both use "tif".
                case LlExportTarget.Tiff:
                case LlExportTarget.MultiTiff:
                    return "tif";
                case LlExportTarget.Jpeg:
                    return "jpg";
                case LlExportTarget.Png:
                    return "png";
                // Unlike GetString, this keeps Xls and Xlsx apart: "xls" and "xlsx".
                case LlExportTarget.Xls:
                    return "xls";
                case LlExportTarget.Xlsx:
                    return "xlsx";
                case LlExportTarget.Docx:
                    return "docx";
                case LlExportTarget.Xps:
                    return "xps";
                case LlExportTarget.Mhtml:
                    return "mhtml";
                case LlExportTarget.Xml:
                    return "xml";
                // Both text targets share "txt", even though their identifiers differ (TXT and
                // TXT_LAYOUT).
                case LlExportTarget.Text:
                case LlExportTarget.TextLayout:
                    return "txt";
                case LlExportTarget.Tty:
                    return "tty";
                // Preview output uses the "ll" extension.
                case LlExportTarget.Preview:
                    return "ll";
                case LlExportTarget.Svg:
                    return "svg";
                case LlExportTarget.Pptx:
                    return "pptx";
                case LlExportTarget.Json:
                    return "json";
                // An enum value with no case yields an empty string, so a caller that appends it
                // after a dot gets a name ending in ".".
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        ///     converts the string to a <c>LlExportTarget</c>
        /// </summary>
        /// <param name="target">
        ///     the export target as string
        /// </param>
        /// <returns>
        ///     the corresponding export target item
        /// </returns>
        /// <exception cref="ListLabelException">
        ///     unknown target
        /// </exception>
        public static LlExportTarget GetTargetFromString(string target)
        {
            // Matching is case-insensitive: the input is upper-cased with the invariant culture
            // before comparison, so "pdf", "Pdf" and "PDF" all return Pdf. Surrounding whitespace
            // is not trimmed, so " PDF" matches nothing and throws. A null target throws a
            // NullReferenceException from ToUpperInvariant before the switch runs.
            switch (target.ToUpperInvariant())
            {
                case "HTML5":
                case "PDF":
                    return LlExportTarget.Pdf;
                case "HTML":
                    return LlExportTarget.Html;
                case "RTF":
                    return LlExportTarget.Rtf;
                case "PICTURE_BMP":
                    return LlExportTarget.Bitmap;
                case "PICTURE_EMF":
                    return LlExportTarget.MetaFile;
                case "PICTURE_TIFF":
                    return LlExportTarget.Tiff;
                case "PICTURE_MULTITIFF":
                    return LlExportTarget.MultiTiff;
                case "PICTURE_JPEG":
                    return LlExportTarget.Jpeg;
                case "PICTURE_PNG":
                    return LlExportTarget.Png;
                // Here "XLS" and "XLSX" are separate, so Xlsx can only be recovered from "XLSX".
                // GetString never produces that string.
                case "XLS":
                    return LlExportTarget.Xls;
                case "XLSX":
                    return LlExportTarget.Xlsx;
                case "DOCX":
                    return LlExportTarget.Docx;
                case "XPS":
                    return LlExportTarget.Xps;
                case "MHTML":
                    return LlExportTarget.Mhtml;
                case "XHTML":
                    return LlExportTarget.Xhtml;
                case "SVG":
                    return LlExportTarget.Svg;
                case "JQM":
                    return LlExportTarget.Jqm;
                case "XML":
                    return LlExportTarget.Xml;
                // "TXT" and "TXT_LAYOUT" are matched whole, so the layout variant needs the full
                // identifier with its underscore.
                case "TXT":
                    return LlExportTarget.Text;
                case "TXT_LAYOUT":
                    return LlExportTarget.TextLayout;
                case "TTY":
                    return LlExportTarget.Tty;
                case "PRV":
                    return LlExportTarget.Preview;
                case "PPTX":
                    return LlExportTarget.Pptx;
                case "JSON":
                    return LlExportTarget.Json;
                // The message is built from the caller's original string, not the upper-cased one,
                // so it shows the input exactly as passed.
                default:
                    throw new ListLabelException(target + " is an unknown export target");
            }
        }

        #endregion Public Methods
    }

    /// <summary>
    /// This is a class for exporting
    /// </summary>
    public sealed class ExportConfiguration
    {
        /// <summary>
        /// Export target format
        /// </summary>
        public LlExportTarget ExportTarget { get; set; }

        /// <summary>
        /// Export show result to printer or other application
        /// </summary>
        public bool ShowResult { get; set; }

        /// <summary>
        /// Project File
        /// </summary>
        public string ProjectFile { get; set; }

        /// <summary>
        /// Path of exporting file
        /// </summary>
        public string Path { get; set; }

        /// <summary>
        /// Project file stream
        /// </summary>
        public Stream ProjectFileStream { get; set; }

        /// <summary>
        /// Printer settings stream
        /// </summary>
        public Stream PrinterSettingsStream { get; set; }

        /// <summary>
        /// Export stream
        /// </summary>
        public Stream ExportStream { get; set; }

        /// <summary>
        /// Project type, default LlProject.Unknown
        /// </summary>
        public LlProject ProjectType { get; set; }

        /// <summary>
        /// Type of printer output box, default LlBoxType.None
        /// </summary>
        public LlBoxType BoxType { get; set; }

        /// <summary>
        /// Export options
        /// </summary>
        public ListLabelExportOptions ExportOptions { get; set; }

        /// <summary>
        /// Additional print mode flags
        /// </summary>
        public LlPrintMode AdditionalPrintModeFlags { get; set; }

        /// <summary>
        /// Export configuration
        /// </summary>
        /// <param name="exportTarget">Export target</param>
        /// <param name="path">Path of exporting file</param>
        /// <param name="projectFile">Project File</param>
        public ExportConfiguration(LlExportTarget exportTarget, string path, string projectFile)
        {
            // This overload reads the project from a file name and writes to a path. ExportStream,
            // ProjectFileStream and PrinterSettingsStream stay null, and ShowResult and
            // AdditionalPrintModeFlags keep their type defaults.
            ExportTarget = exportTarget;
            Path = path;
            ProjectFile = projectFile;
            // Every constructor sets BoxType to None and ProjectType to Unknown, which matches the
            // property comments. The options object is created with a null argument, so
            // ExportOptions is never null after construction.
            BoxType = LlBoxType.None;
            ProjectType = LlProject.Unknown;

            // options
            ExportOptions = new ListLabelExportOptions(null);
        }

        /// <summary>
        /// Export configuration
        /// </summary>
        /// <param name="exportTarget">Export target</param>
        /// <param name="path">Path of exporting file</param>
        /// <param name="projectFileStream">Project File Stream</param>
        public ExportConfiguration(LlExportTarget exportTarget, string path, Stream projectFileStream)
            : this(exportTarget, path, projectFileStream, null)
        {
        }

        /// <summary>
        /// Export configuration
        /// </summary>
        /// <param name="exportTarget">Export target</param>
        /// <param name="path">Path of exporting file</param>
        /// <param name="projectFileStream">Project File Stream</param>
        /// <param name="printerSettingsStream">Printer settings</param>
        public ExportConfiguration(LlExportTarget exportTarget, string path, Stream projectFileStream, Stream printerSettingsStream)
        {
            // This overload reads the project from a stream and writes to a path. ProjectFile and
            // ExportStream stay null. The three-argument stream overload passes null for the
            // printer settings.
            ExportTarget = exportTarget;
            Path = path;
            ProjectFileStream = projectFileStream;
            PrinterSettingsStream = printerSettingsStream;
            // Because both path-based overloads take a string second argument and differ only in
            // the third, a call whose third argument is a bare null literal is ambiguous between
            // them and will not compile without a cast.
            ProjectType = LlProject.Unknown;
            BoxType = LlBoxType.None;

            // options
            ExportOptions = new ListLabelExportOptions(null);
        }

        /// <summary>
        /// Export configuration with export stream
        /// </summary>
        /// <param name="exportTarget">Export target</param>
        /// <param name="exportStream">Export stream</param>
        /// <param name="projectFileStream">Project File Stream</param>
        public ExportConfiguration(LlExportTarget exportTarget, Stream exportStream, Stream projectFileStream)
            : this(exportTarget, exportStream, projectFileStream, null)
        {
        }

        /// <summary>
        /// Export configuration with export stream
        /// </summary>
        /// <param name="exportTarget">Export target</param>
        /// <param name="exportStream">Export stream</param>
        /// <param name="projectFile">Project File</param>
        public ExportConfiguration(LlExportTarget exportTarget, Stream exportStream, string projectFile)
            : this(exportTarget, exportStream, null, null)
        {
            // The chained constructor has no project file parameter and leaves ProjectFile null,
            // so it is assigned here after chaining. Both streams passed to it are null, so this
            // configuration reads its project by file name and writes to exportStream.
            ProjectFile = projectFile;
            ProjectType = LlProject.Unknown;
        }

        /// <summary>
        /// Export configuration with export stream
        /// </summary>
        /// <param name="exportTarget">Export target</param>
        /// <param name="exportStream">Export stream</param>
        /// <param name="projectFileStream">Project File Stream</param>
        /// <param name="printerSettingsStream">Printer settings</param>
        public ExportConfiguration(LlExportTarget exportTarget, Stream exportStream, Stream projectFileStream, Stream printerSettingsStream)
        {
            // This overload writes to a stream instead of a path, so Path and ProjectFile stay
            // null. Both other stream-output overloads chain here.
            ExportTarget = exportTarget;
            ExportStream = exportStream;
            ProjectFileStream = projectFileStream;
            PrinterSettingsStream = printerSettingsStream;
            // As in the other constructors, ProjectType and BoxType are set explicitly here.
            // ExportOptions is created last, so every configuration starts with its own options
            // object.
            ProjectType = LlProject.Unknown;
            BoxType = LlBoxType.None;

            // options
            ExportOptions = new ListLabelExportOptions(null);
        }
    }
}

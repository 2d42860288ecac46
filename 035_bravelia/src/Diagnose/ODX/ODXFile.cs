/*
 * Loads ODX diagnostic data from a PDX-style directory or from streams, links the main root with
 * its referenced documents, writes them back as indented XML, and renders an HTML overview. Every
 * open path ends in the same setup: the main ODXRoot gets fresh lookup lists and dictionaries,
 * referenced roots get the very same instances, the main root is first in ExternalReferences, and
 * only then is Lookup called. File discovery prefers the index.xml list and falls back to every
 * top-level file, keeping only files whose first non-empty line starts with an XML declaration.
 * getOverviewAsHtml reads the linked model through ODX and the shared BaseVariants dictionary and
 * emits navigation links whose anchors match the ids of the sections written below them.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Serialization;
using bravelia.ASAP2.Properties;
using bravelia.Helpers;

namespace bravelia.Diagnose.ODX
{
    public sealed class ODXFile
    {
        #region private members

        /// <summary>
        /// Matches one EXTERNAL-DOC element with a quoted HREF, ignoring case; the inner text may
        /// not contain '&lt;', so elements with nested markup are left untouched by
        /// buildHtmlFromDescription.
        /// </summary>
        private static readonly Regex htmlExternDocsRegex;
        /// <summary>
        /// Reads index.xml into a PDXIndex during file discovery.
        /// </summary>
        private static readonly XmlSerializer indexSerializer;

        #endregion private members

        #region internal members

        /// <summary>
        /// Single serializer for ODXRoot, used here for every deserialization of main and
        /// referenced documents and for both writes in save.
        /// </summary>
        internal static readonly XmlSerializer pdxSerializer;

        #endregion internal members

        #region constructors

        /// <summary>
        /// Builds the regex and both serializers once, so repeated open and save calls reuse them.
        /// </summary>
        static ODXFile()
        {
            htmlExternDocsRegex = new Regex(@"<\s*EXTERNAL-DOC\s+?(?<href>HREF\s*=\s*""(?<hrefvalue>[^""]+)"")\s*>(?<innerxml>[^<]+)</\s*EXTERNAL-DOC\s*>",
                RegexOptions.IgnoreCase);
            indexSerializer = new XmlSerializer(typeof(PDXIndex));
            pdxSerializer = new XmlSerializer(typeof(ODXRoot));
        }

        /// <summary>
        /// Only the static open methods create instances, after the root has been linked and looked
        /// up.
        /// </summary>
        private ODXFile(ODXRoot odx)
        {
            ODX = odx;
        }

        #endregion constructors

        #region properties

        /// <summary>
        /// Delegates to the root, which the open methods set only when loading from files;
        /// stream-loaded roots keep whatever deserialization left.
        /// </summary>
        public string SourceFile
        {
            get
            {
                return ODX.SourceFile;
            }
        }

        /// <summary>
        /// The linked main root; referenced roots are reachable through its ExternalReferences
        /// list.
        /// </summary>
        public readonly ODXRoot ODX;

        #endregion properties

        #region public methods

        /// <summary>
        /// Writes the main root to path and every other root in ExternalReferences next to it, each
        /// under the file name of its own SourceFile; the main root is skipped in the loop because
        /// it was already written.
        /// </summary>
        public void save(string path)
        {
            var xmlns = new XmlSerializerNamespaces();
            // Declares the xsi prefix on the serialized root element.
            xmlns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance");

            // For a bare file name the directory is empty, nothing is created, and Path.Combine
            // below then yields the referenced file names relative to the working directory.
            var dir = Path.GetDirectoryName(path);
            if (!string.IsNullOrEmpty(dir) && !Directory.Exists(dir))
            {
                Directory.CreateDirectory(dir);
            }

            // UTF-8 writer with one tab per nesting level; the same settings are repeated for each
            // referenced file.
            using (var writer = new XmlTextWriter(path, Encoding.UTF8))
            {
                writer.Formatting = Formatting.Indented;
                writer.IndentChar = '\t';
                writer.Indentation = 1;
                pdxSerializer.Serialize(writer, ODX, xmlns);
            }

            foreach (var odxObj in ODX.ExternalReferences)
            {
                if (odxObj != ODX)
                {
                    // Only the file name of the source path is kept, so a referenced document
                    // loaded from elsewhere is still written into the target directory.
                    using (var writer = new XmlTextWriter(Path.Combine(dir, Path.GetFileName(odxObj.SourceFile)), Encoding.UTF8))
                    {
                        writer.Formatting = Formatting.Indented;
                        writer.IndentChar = '\t';
                        writer.Indentation = 1;
                        pdxSerializer.Serialize(writer, odxObj, xmlns);
                    }
                }
            }
        }

        /// <summary>
        /// Builds one HTML page: for each ODXRoot property holding a documentation container it
        /// first writes navigation links and then the matching sections, closing with a footer that
        /// gives the time, app name and version, elapsed seconds and source file.
        /// </summary>
        public string getOverviewAsHtml()
        {
            // Millisecond tick count, turned into the elapsed seconds shown in the footer.
            var start = Environment.TickCount;
            var builder = new StringBuilder();
            builder.Append(Resources.strODXHtml);
            builder.Append("<h1>Overview</h1><ul>");
            // Containers are found by reflection, so any public instance property of ODXRoot whose
            // type derives from BaseDocInfoContainer takes part without further code here.
            var properties = typeof(ODXRoot).GetProperties(BindingFlags.Public
                | BindingFlags.Instance);
            foreach (var item in properties)
            {
                // IsSubclassOf is false for BaseDocInfoContainer itself, so only properties typed
                // as a derived class pass.
                if (!item.PropertyType.IsSubclassOf(typeof(BaseDocInfoContainer)))
                {
                    continue;
                }

                // Unset container properties yield null and are skipped, producing neither links
                // nor sections.
                var value = item.GetValue(ODX, null) as BaseDocInfoContainer;
                if (value == null)
                {
                    continue;
                }

                if (value.ADMIN_DATA != null)
                {
                    builder.Append("<li><a href='#ADMIN_DATA'>Administrative data</a></li>");
                }

                // The team member link appears whenever company data exists; the related documents
                // link additionally needs at least one company with a non-empty RELATED_DOCS
                // array.
                if (value.COMPANY_DATAS?.Count > 0)
                {
                    builder.Append("<li><a href='#TEAM_MEMBERS'>Team members</a></li>");
                    bool related = false;
                    foreach (var cdata in value.COMPANY_DATAS)
                    {
                        if (cdata.COMPANY_SPECIFIC_INFO?.RELATED_DOCS?.Length > 0)
                        {
                            related = true;
                            break;
                        }
                    }
                    if (related)
                    {
                        builder.Append("<li><a href='#RELATED_DOCS'>Related Documents</a></li>");
                    }
                }

                // Protocol and variant links are written only for diagnostic layer containers;
                // they point at sections written further down with the same ids.
                if (value is DiagLayerContainer divSinf)
                {
                    if (divSinf.PROTOCOLS?.Count > 0)
                    {
                        builder.Append("<li><a href='#PROTOCOLS'>Defined protocols</a><ul>");
                        foreach (var protocol in divSinf.PROTOCOLS)
                        {
                            builder.Append($"<li><a href='#{protocol.ID}'>{protocol}</a></li>");
                        }
                        builder.Append("</ul></li>");
                    }

                    if (divSinf.ECU_VARIANTS?.Count > 0)
                    {
                        // Base variants come from the root-wide dictionary filled during Lookup,
                        // not from this container, and are listed only when the container has ECU
                        // variants.
                        if (ODX.BaseVariants.Count > 0)
                        {
                            builder.Append("<li><a href='#BASE_VARIANTS'>Base variants</a><ul>");
                            foreach (var baseV in ODX.BaseVariants.Values)
                            {
                                builder.Append($"<li><a href='#{baseV.SHORT_NAME}'>{baseV}</a></li>");
                            }
                            builder.Append("</ul></li>");
                        }
                        builder.Append("<li><a href='#ECU_VARIANTS'>ECU variants</a><ul>");
                        foreach (var ecuVariant in divSinf.ECU_VARIANTS)
                        {
                            builder.Append($"<li><a href='#{ecuVariant.SHORT_NAME}'>{ecuVariant}</a></li>");
                        }
                        builder.Append("</ul></li>");
                    }
                }
                // Closes the link list and appends the container's own description before the
                // detail sections.
                builder.Append("</ul>" + value.Description);

                if (value.ADMIN_DATA != null)
                {
                    builder.Append("<h2 id='ADMIN_DATA'>Administrative data</h2>");
                    if (!string.IsNullOrEmpty(value.ADMIN_DATA.LANGUAGE))
                    {
                        builder.Append("<p>Language: " + value.ADMIN_DATA.LANGUAGE + "</p>");
                    }
                    // Revision rows link their label to the per-revision modification heading
                    // written below, whose id is that same label.
                    if (value.ADMIN_DATA.DOC_REVISIONS?.Count > 0)
                    {
                        builder.Append("<h3>Revisions</h3>");
                        // The resource supplies the opening table markup and header row; each
                        // buildHtmlTableLine call adds one row and the literal closes the table.
                        builder.Append(Resources.strODXDocRevHtmlTbl);
                        foreach (var rev in value.ADMIN_DATA.DOC_REVISIONS)
                        {
                            builder.Append(
                                Extensions.buildHtmlTableLine(new string[] {
                                            $"<a href='#{rev.REVISION_LABEL}'>{rev.REVISION_LABEL}</a>",
                                            rev.DATE.ToString(CultureInfo.InvariantCulture),
                                            rev.TOOL,
                                            rev.TeamMemberRef != null ? $"<a href='#{rev.TEAM_MEMBER_REF.ID_REF}'>{rev.TeamMemberRef}</a>" : string.Empty,
                                            rev.STATE
                                }));
                        }
                        builder.Append("</table>");

                        // Revisions with null MODIFICATIONS get no heading or table in this
                        // section.
                        builder.Append("<h3>Modifications</h3>");
                        foreach (var rev in value.ADMIN_DATA.DOC_REVISIONS)
                        {
                            if (rev.MODIFICATIONS != null)
                            {
                                // This id is the target of the revision label links in the table
                                // above.
                                builder.Append("<h4 id='" + rev.REVISION_LABEL + "'>Revision " + rev.REVISION_LABEL + "</h4>");
                                builder.Append(Resources.strODXModHtmlTbl);
                                foreach (var mod in rev.MODIFICATIONS)
                                {
                                    builder.Append(
                                        Extensions.buildHtmlTableLine(new string[] {
                                            mod.REASON,
                                            mod.CHANGE
                                        }));
                                }
                                builder.Append("</table>");
                            }
                        }
                    }
                }

                        // The team member table and the related documents section are both written
                        // whenever company data exists, even if every company lacks team members
                        // or related documents, leaving the tables with only their header.
                        if (value.COMPANY_DATAS?.Count > 0)
                        {
                            builder.Append("<h3 id='TEAM_MEMBERS'>Team members</h3>");
                            builder.Append(Resources.strODXTeamMemberHtmlTbl);
                            foreach (var cdata in value.COMPANY_DATAS)
                            {
                                if (cdata.TEAM_MEMBERS != null)
                                {
                                    foreach (var member in cdata.TEAM_MEMBERS)
                                    {
                                        // Members with an e-mail address get their name wrapped in
                                        // a link; member.ID is passed as the extra argument of
                                        // buildHtmlTableLine.
                                        builder.Append(
                                            Extensions.buildHtmlTableLine(new string[] {
                                            cdata.ToString(),
                                            string.IsNullOrEmpty(member.EMAIL) ? member.ToString() : $"<a href='mailto://{member.EMAIL}'>{member.ToString()}</a>",
                                            member.DEPARTMENT,
                                            member.PHONE,
                                            member.FAX,
                                            member.ADDRESS,
                                            member.ZIP,
                                            member.CITY
                                            }, member.ID));
                                    }
                                }
                            }
                            builder.Append("</table>");

                            // One row per related document of each company, with the company
                            // LONG_NAME in the first column and the document date in invariant
                            // culture.
                            builder.Append("<h3 id='RELATED_DOCS'>Related Documents</h3>");
                            builder.Append(Resources.strODXRelDocHtmlTbl);
                            foreach (var cdata in value.COMPANY_DATAS)
                            {
                                if (cdata.COMPANY_SPECIFIC_INFO != null)
                                {
                                    if (cdata.COMPANY_SPECIFIC_INFO.RELATED_DOCS != null)
                                    {
                                        foreach (var doc in cdata.COMPANY_SPECIFIC_INFO.RELATED_DOCS)
                                        {
                                            builder.Append(
                                                Extensions.buildHtmlTableLine(new string[] {
                                                cdata.LONG_NAME,
                                                doc.XDOC.ToString(),
                                                doc.XDOC.NUMBER,
                                                doc.XDOC.STATE,
                                                doc.XDOC.DATE.ToString(CultureInfo.InvariantCulture),
                                                doc.XDOC.PUBLISHER
                                                }));
                                        }
                                    }
                                }
                            }
                            builder.Append("</table>");
                        }

                // Second pass over the same diagnostic layer container, now writing the sections
                // that the earlier links point to.
                if (value is DiagLayerContainer dv)
                {
                    if (dv.PROTOCOLS?.Count > 0)
                    {
                        builder.Append("<h3 id='PROTOCOLS'>Defined Protocols</h3>");
                        foreach (var protocol in dv.PROTOCOLS)
                        {
                            // A protocol without parameters gets no heading or table here,
                            // although it is still listed in the navigation links.
                            if (protocol.Parameters.Count > 0)
                            {
                                builder.Append($"<h4 id='{protocol.ID}'>Protocol {protocol} ({protocol.TYPE})</h4>{protocol.Description}");
                                builder.Append(Resources.strODXProtocolsHtmlTbl);
                                foreach (var param in protocol.Parameters)
                                {
                                    // "<br>" is removed from parameter descriptions so each fits
                                    // on one line in its table cell.
                                    builder.Append(
                                        Extensions.buildHtmlTableLine(new string[] {
                                            param.ToString(),
                                            param.VALUE,
                                            param.Description.Replace("<br>", string.Empty)
                                        }));
                                }
                                builder.Append("</table>");
                            }
                        }
                    }

                    // Base variant sections are written only inside a container with ECU variants,
                    // mirroring the condition used for the navigation links.
                    if (dv.ECU_VARIANTS?.Count > 0)
                    {
                        if (ODX.BaseVariants.Count > 0)
                        {
                            builder.Append($"<h3 id='BASE_VARIANTS'>Base variants</h3><p>{ODX.BaseVariants.Count} defined base variants</p>");
                            foreach (var baseV in ODX.BaseVariants.Values)
                            {
                                builder.Append($"<h4 id='{baseV.SHORT_NAME}'>{baseV}</h4><p>{baseV.Description}</p>");
                                if (baseV.Protocols?.Count > 0)
                                {
                                    builder.Append("<p>Supported protocol(s): ");
                                    foreach (var prot in baseV.Protocols)
                                    {
                                        builder.Append($"<a href='#{prot.ID}'>{prot}</a>, ");
                                    }
                                    // Drops the trailing ", " after the last protocol link; this
                                    // runs only when at least one protocol was appended.
                                    builder.Remove(builder.Length - 2, 2);
                                    builder.Append("</p>");
                                }

                                addTroubleCodes(baseV, builder);
                                addServices(baseV, builder);
                            }
                        }

                        builder.Append($"<h3 id='ECU_VARIANTS'>ECU variants</h3><p>{dv.ECU_VARIANTS.Count} defined ECU variants</p>");
                        foreach (var ecuVariant in dv.ECU_VARIANTS)
                        {
                            // An ECU variant without a resolved parent gets only a warning
                            // heading, with no description, protocols, trouble codes or services.
                            if (ecuVariant.Parent == null)
                            {
                                builder.Append($"<h4 id='{ecuVariant.SHORT_NAME}'>{ecuVariant} (Base variant not defined)!</h4>");
                            }
                            else
                            {
                                builder.Append($"<h4 id='{ecuVariant.SHORT_NAME}'>{ecuVariant} (Base variant <a href='#{ecuVariant.Parent.SHORT_NAME}'>{ecuVariant.Parent}</a>)</h4><p>{ecuVariant.Description}<p>");
                                // Protocols shown for an ECU variant are those of its parent base
                                // variant.
                                if (ecuVariant.Parent.Protocols.Count > 0)
                                {
                                    builder.Append("<p>Supported protocol(s): ");
                                    foreach (var protocol in ecuVariant.Parent.Protocols)
                                    {
                                        builder.Append($"<a href='#{protocol.ID}'>{protocol}</a>, ");
                                    }
                                    builder.Remove(builder.Length - 2, 2);
                                    builder.Append("</p>");
                                }

                                addTroubleCodes(ecuVariant, builder);
                                addServices(ecuVariant, builder);
                            }
                        }
                    }
                }
            }

            var time = DateTime.Now.ToString(CultureInfo.InvariantCulture);
            // Tick difference in milliseconds divided by 1000, printed with two decimals: 1534 ms
            // becomes "1.53".
            var dif = (Environment.TickCount - start) / 1e3;
            builder.Append(string.Format("<hr/><p style='font-size:80%;color:gray;'>Generated on {0} by {1} {2} in {3:f2} seconds<br>source file: {4}</p>", time,
                Extensions.AppName, Extensions.AppVersion, dif, SourceFile));
            builder.Append("</BODY></HTML>");
            return builder.ToString();
        }

        /// <summary>
        /// Groups the variant's services by each referenced function class and writes one table row
        /// per service and class; a service with two class references appears twice, and nothing at
        /// all is written when no service has a class reference.
        /// </summary>
        private void addServices(EcuVariant ecuVariant, StringBuilder builder)
        {
            // The sorted dictionary orders the groups by FunctClass's default comparer, so rows
            // appear grouped and in that order.
            var dict = new SortedDictionary<FunctClass, List<DiagService>>();
            foreach (DiagService service in ecuVariant.DiagServices)
            {
                // Lists are created on first use of a class and reused afterwards.
                foreach (var funcRef in service.FunctClassRefs)
                {
                    if (!dict.TryGetValue(funcRef, out var list))
                    {
                        list = new List<DiagService>();
                        dict[funcRef] = list;
                    }

                    list.Add(service);
                }
            }
            // No heading or empty table is emitted for a variant without classified services.
            if (dict.Count == 0)
            {
                return;
            }

            builder.Append("<h4>Supported diagnostic services</h4>");
            builder.Append(Resources.strODXDiagServicesHtmlTbl);
            foreach (var item in dict)
            {
                foreach (var service in item.Value)
                {
                    // Services without a request are left out of the table.
                    if(service.RequestRef != null)
                    {
                        // The request column shows the coded value of the first coded-constant
                        // parameter as at least two hex digits, so 34 becomes "0x22"; if the
                        // request has no such parameter, the cell is just "0x".
                        builder.Append(
                            Extensions.buildHtmlTableLine(new string[] {
                            item.Key.ToString(),
                            service.ToString(),
                            "0x" + ((ParCodedConst)service.RequestRef.PARAMS.FirstOrDefault(x => x is ParCodedConst))?.CODED_VALUE.ToString("X2"),
                            service.Addressing.ToString(),
                            service.SEMANTIC}));
                    }
                }
            }
            builder.Append("</table>");
        }

        /// <summary>
        /// Writes one row per DTC of every DTC DOP in the variant's data dictionary, or nothing
        /// when there are no DOPs.
        /// </summary>
        private void addTroubleCodes(EcuVariant baseV, StringBuilder builder)
        {
            // A DOP list that is present but whose DOPs hold no DTCs still yields the heading and
            // an empty table.
            if (baseV.DiagDataDictionarySpec.DtcDops.Count == 0)
            {
                return;
            }

            builder.Append("<h4>Defined diagnostic trouble codes</h4>");
            builder.Append(Resources.strODXDTCHtmlTbl);
            foreach (DtcDop dtcDop in baseV.DiagDataDictionarySpec.DtcDops)
            {
                foreach (Dtc dtc in dtcDop.Dtcs.Values)
                {
                    // Without a display code the numeric trouble code is shown as six hex digits:
                    // 4660 becomes "0x001234".
                    builder.Append(
                        Extensions.buildHtmlTableLine(new string[] {
                            dtc.SHORT_NAME,
                            dtc.TEXT,
                            dtc.DISPLAY_TROUBLE_CODE ?? $"0x{dtc.TROUBLE_CODE:X6}"
                        }));
                }
            }
            builder.Append("</table>");
        }

        /// <summary>
        /// Loads the file at path as the main document and gathers the other ODX files of its
        /// directory, then links them through the overload that takes a root.
        /// </summary>
        public static ODXFile open(string path)
        {
            // A null result means no XML file in the discovered list had the requested file name.
            var odx = open(path, true, out var files);
            if (odx == null)
            {
                throw new NonCompliantException("not an ODX file");
            }
            // The collected files become AvailableFiles, so referenced documents can be located
            // among them later.
            return open(odx, files);
        }

        /// <summary>
        /// Prepares a deserialized root for Lookup: every lookup list and dictionary is replaced
        /// with a new empty one, so any content they held beforehand is discarded.
        /// </summary>
        public static ODXFile open(ODXRoot root, IList<string> files)
        {
            root.ExternalReferences = new List<ODXRoot>();
            root.AvailableFiles = files;
            root.ParserEvents = new List<ParserEventArgs>();
            root.ProtocolsDict = new Dictionary<string, Protocol>();
            root.SessionsDict = new Dictionary<string, Session>();
            root.BaseVariants = new Dictionary<string, BaseVariant>();
            root.ServicesDict = new Dictionary<string, DiagService>();
            root.ParametersDict = new Dictionary<string, ParBase>();
            root.IdsDict = new Dictionary<string, NamedId>();
            root.LinksDict = new Dictionary<string, ProtStack>();
            // The root is the first entry of its own reference list.
            root.ExternalReferences.Add(root);
            // Runs only after every collection above exists, so Lookup starts from empty lookup
            // tables.
            root.Lookup();
            return new ODXFile(root);
        }

        /// <summary>
        /// Loads the main document and optional referenced documents from streams instead of files;
        /// no file list is gathered, so AvailableFiles stays empty.
        /// </summary>
        public static ODXFile open(Stream mainOdxStream, IEnumerable<Stream> odxReferencesStream = null)
        {
            var root = (ODXRoot)pdxSerializer.Deserialize(mainOdxStream);
            if (root == null)
            {
                throw new NonCompliantException("not an ODX file");
            }
            // A document without a model version is rejected before any linking.
            if (string.IsNullOrEmpty(root.MODEL_VERSION))
            {
                throw new NonCompliantException("ODX version not recognized");
            }
            // The root is placed first in its own reference list, as in the other open overload.
            root.ExternalReferences = new List<ODXRoot>() { root };
            root.AvailableFiles = new List<string>();
            root.ParserEvents = new List<ParserEventArgs>();
            root.ProtocolsDict = new Dictionary<string, Protocol>();
            root.SessionsDict = new Dictionary<string, Session>();
            root.BaseVariants = new Dictionary<string, BaseVariant>();
            root.ServicesDict = new Dictionary<string, DiagService>();
            root.ParametersDict = new Dictionary<string, ParBase>();
            root.IdsDict = new Dictionary<string, NamedId>();
            root.LinksDict = new Dictionary<string, ProtStack>();

            // Each referenced stream is deserialized in order; only roots returning company data
            // are linked, the others are dropped.
            if (odxReferencesStream != null)
            {
                foreach (var refStream in odxReferencesStream)
                {
                    var refRoot = (ODXRoot)pdxSerializer.Deserialize(refStream);
                    if(refRoot.getFirstCompanyData() != null)
                    {
                        root.ExternalReferences.Add(refRoot);
                        // Assigns the main root's collection instances rather than copies, so
                        // whatever Lookup adds through any linked root is visible from all of
                        // them.
                        refRoot.ExternalReferences = root.ExternalReferences;
                        refRoot.AvailableFiles = root.AvailableFiles;
                        refRoot.ParserEvents = root.ParserEvents;
                        refRoot.ProtocolsDict = root.ProtocolsDict;
                        refRoot.SessionsDict = root.SessionsDict;
                        refRoot.BaseVariants = root.BaseVariants;
                        refRoot.ServicesDict = root.ServicesDict;
                        refRoot.ParametersDict = root.ParametersDict;
                        refRoot.IdsDict = root.IdsDict;
                        refRoot.LinksDict = root.LinksDict;
                    }                    
                }
            }

            // Runs after all references are linked, so the shared tables span every linked
            // document.
            root.Lookup();
            return new ODXFile(root);
        }

        /// <summary>
        /// Lists candidate files of a directory: the ODX-DATA entries from index.xml when that file
        /// exists and yields any, otherwise every file at the top level of the directory.
        /// </summary>
        private static IEnumerable<string> getAllODXFilesAsString(string path)
        {
            var list = new List<string>();
            try
            {
                // Any failure reading or deserializing the index is swallowed and leads to the
                // directory fallback.
                var index = Path.Combine(path, "index.xml");
                if (File.Exists(index))
                {
                    using (var fs = new FileStream(index, FileMode.Open, FileAccess.Read))
                    {
                        var odxIndex = (PDXIndex)indexSerializer.Deserialize(fs);
                        // Passes the category name and the directory to the index, which builds
                        // the file paths.
                        list.AddRange(odxIndex.getFiles("ODX-DATA", path));
                    }
                }
            }
            catch
            {
            }
            try
            {
                // The fallback runs only when the index gave no files; a failure listing the
                // directory leaves the result empty.
                if (list.Count == 0)
                {
                    list.AddRange(Directory.GetFiles(path, "*.*", SearchOption.TopDirectoryOnly));
                }
            }
            catch
            {
            }
            return list;
        }

        /// <summary>
        /// Splits the XML files of a directory into the main root and the remaining files. With
        /// main true, path names a file and the root is the first XML file of that name, compared
        /// in lower case; with main false, path is the directory itself and the root is picked by
        /// content.
        /// </summary>
        private static ODXRoot open(string path, bool main, out IList<string> files)
        {
            ODXRoot result = null;
            files = new List<string>();
            // With main false the lower-cased path is used as the directory and mainFile stays
            // null.
            var dir = main ? Path.GetDirectoryName(path) : path.ToLower();
            // A null mainFile never equals a file name, so in directory mode every XML file lands
            // in files.
            var mainFile = main ? Path.GetFileName(path).ToLower() : null;

            foreach (var file in getAllODXFilesAsString(dir))
            {
                // The exception filter swallows errors for every file except the requested main
                // file, whose read or parse errors reach the caller.
                try
                {
                    var fname = Path.GetFileName(file).ToLower();
                    // Files whose first non-empty line is not an XML declaration, and the index
                    // itself, are neither root nor reference candidates.
                    if (!isXmlFile(file) || fname == "index.xml")
                    {
                        continue;
                    }

                    // Only the first matching file becomes the root; a later file with the same
                    // name is collected with the others.
                    if (result == null && fname == mainFile)
                    {
                        using (var stream = new FileStream(file, FileMode.Open, FileAccess.Read))
                        {
                            var odxObj = (ODXRoot)pdxSerializer.Deserialize(stream);
                            odxObj.SourceFile = file;
                            result = odxObj;
                        }
                    }
                    else
                    {
                        // Non-root XML files are collected as candidates for resolving references.
                        files.Add(file);
                    }
                }
                catch (Exception) when (!main || Path.GetFileName(file).ToLower() != mainFile)
                {
                }
            }

            // In directory mode the root is the first file containing an ECU-VARIANT tag, else a
            // BASE-VARIANT tag, else a DIAG-LAYER-CONTAINER tag.
            if (!main && result == null)
            {
                // The search texts end in a space, so only opening tags followed by attributes
                // match.
                var path2 = findFirstMatch(files, "<ECU-VARIANT ", isPattern: false)
                    ?? findFirstMatch(files, "<BASE-VARIANT ", isPattern: false)
                    ?? findFirstMatch(files, "<DIAG-LAYER-CONTAINER ", isPattern: false);
                if (path2 != null)
                {
                    using (var stream = new FileStream(path2, FileMode.Open, FileAccess.Read))
                    {
                        var odxObj = (ODXRoot)pdxSerializer.Deserialize(stream);
                        odxObj.SourceFile = path2;
                        // The chosen root file is removed so it does not also appear as a
                        // reference candidate.
                        files.Remove(path2);
                        result = odxObj;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// True when the first non-empty line, trimmed, starts with "&lt;?xml"; a line of only
        /// spaces already counts as that first line and gives false, as does an empty file.
        /// </summary>
        private static bool isXmlFile(string p)
        {
            string line;
            using (var file = new StreamReader(p))
            {
                while ((line = file.ReadLine()) != null)
                {
                    if (line.Length > 0)
                    {
                        return line.Trim().StartsWith("<?xml");
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Resolves a reference to a file: first by a file name without extension equal to DOCREF
        /// ignoring case, so DOCREF "DLC_X" finds ".../dlc_x.odx-d", otherwise by the first XML
        /// file containing ID="ID_REF".
        /// </summary>
        internal static string find(IEnumerable<string> files, IdRef searchRef)
        {
            string file;
            if ((file = files.FirstOrDefault(x => Path.GetFileNameWithoutExtension(x)
                .Equals(searchRef.DOCREF, StringComparison.OrdinalIgnoreCase))) != null)
            {
                return file;
            }

            // Plain, case-sensitive text search, so the attribute must be written exactly with
            // double quotes.
            return findFirstMatch(files, $"ID=\"{searchRef.ID_REF}\"");
        }

        /// <summary>
        /// Returns the first XML file in which some line after the first non-empty one contains
        /// match, as plain text or, with isPattern, as a regex; files are read lazily and the
        /// search stops at the first hit.
        /// </summary>
        internal static string findFirstMatch(IEnumerable<string> files, string match, bool isPattern = false)
        {
            return files.FirstOrDefault(file =>
            {
                // The regex is rebuilt for each file scanned.
                Regex regex = null;
                if (isPattern)
                {
                    regex = new Regex(match);
                }

                string line;
                using (var reader = new StreamReader(file))
                {
                    // check flips after the first non-empty line, which is only tested for the XML
                    // declaration and never searched for match.
                    var check = false;
                    while ((line = reader.ReadLine()) != null)
                    {
                        if (!check && line.Length > 0)
                        {

                            // A file whose first non-empty line is not an XML declaration is
                            // rejected without reading further.
                            var isLine = line.Trim().StartsWith("<?xml");
                            if (!isLine)
                            {
                                return false;
                            }

                            check = true;
                        }
                        else
                        {
                            // Lines are searched one at a time, so text split across lines is not
                            // found.
                            if (regex != null ? regex.Match(line).Success : line.Contains(match))
                            {
                                return true;
                            }
                        }
                    }
                }

                return false;
            });
        }

        /// <summary>
        /// Directory-mode entry point: path is a directory, and files receives every other XML file
        /// there.
        /// </summary>
        public static ODXRoot getPDXRoot(string path, out IList<string> files)
        {
            return open(path, false, out files);
        }

        /// <summary>
        /// Sets innerXml as the content of node, or of a new detached DESC element when node is
        /// null; returns null and leaves node untouched when innerXml is null or empty.
        /// </summary>
        internal static XmlNode injectInnerXml(XmlNode node, string innerXml)
        {
            if (string.IsNullOrEmpty(innerXml))
            {
                return null;
            }

            // Assigning InnerXml parses the string, so markup that is not well-formed throws an
            // XmlException.
            if (node != null)
            {
                node.InnerXml = innerXml;
                return node;
            }
            // The new element is created in a fresh XmlDocument and is not attached to any tree.
            var document = new XmlDocument();
            var desc = document.CreateNode(XmlNodeType.Element, "DESC", null);
            desc.InnerXml = innerXml;
            return desc;
        }

        /// <summary>
        /// Turns a description into a full HTML page: each EXTERNAL-DOC element becomes a list item
        /// linking to the referenced file in the directory of SourceFile, and EXTERNAL-DOCS
        /// wrappers become a paragraph headed "External Documents:".
        /// </summary>
        public string buildHtmlFromDescription(string content)
        {
            System.Text.RegularExpressions.Match match;
            var result = content;
            var position = 0;
            // The next search restarts at the start of the last replacement; the replacement
            // contains no EXTERNAL-DOC tag, so it is not matched again.
            while ((match = htmlExternDocsRegex.Match(result, position)).Success)
            {
                var builder = new StringBuilder(result);
                var text = match.Groups["hrefvalue"].Value;
                var str = string.Format("<li><a href=\"file://{0}/{1}\">{2}</a></li>", Path.GetDirectoryName(SourceFile)?.Replace('\\', '/'), text.Replace("%20", " "), match.Groups["innerxml"].Value);
                var value = match.Groups["href"].Value;
                // The range-limited Replace changes only this occurrence, even if identical
                // elements appear elsewhere.
                result = builder.Replace(match.Value, str, match.Index, match.Value.Length).ToString();
                position = match.Index;
            }
            var builder1 = new StringBuilder(result);
            // These replacements are case-sensitive, unlike the element regex.
            builder1.Replace("</EXTERNAL-DOCS>", "</p>");
            builder1.Replace("<EXTERNAL-DOCS>", "<p>External Documents:");
            // Wraps the result in the same page header resource and closing tags used by
            // getOverviewAsHtml.
            builder1.Insert(0, Resources.strODXHtml);
            builder1.Append("</BODY></HTML>");
            return builder1.ToString();
        }

        #endregion public methods
    }
}

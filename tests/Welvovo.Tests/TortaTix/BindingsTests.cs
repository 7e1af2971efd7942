/*
 * Loads the built WPF program as metadata only, resolved against .NET Framework 4.8 reference
 * assemblies, and checks every binding path in its XAML files. Verificateur walks each XAML tree
 * top-down and carries the DataContext type. It resolves each binding path member by member and
 * collects unresolved ones in Erreurs. Views that get their DataContext from where they are used
 * are collected in Usages. The outer loop replays all files until Usages stops growing. Fichier
 * must be set before each walk because it prefixes the error messages.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Linq;
using Xunit;

namespace Welvovo.Tests.TortaTix
{
    // Each {Binding} of a WPF program's XAML names a member of its DataContext's type, and each further segment of its path
    // a member of the type before it. The DataContext comes from
    // DataContext="{x:Static ...}" / "{Binding X}", d:DataContext="{d:DesignInstance ...}", a DataTemplate's DataType,
    // or the item type of the ItemsSource / Content a template shows; bindings whose source can't be told are skipped.
    // Types are read from the built assembly's metadata (WPF does not load here).
    public class BindingsTests
    {
        [Theory]
        [InlineData("src/TortaTix.Wpf", "TortaTix.Wpf")]
        [InlineData("src/TelviVel", "TelviVel")]
        public void ChaqueBindingDesignUnMembreDuViewModel(string dossier, string programme)
        {
            var racine = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(racine, "Welvovo.sln"))) racine = Path.GetDirectoryName(racine.TrimEnd('/', '\\'));
            // The last folder name of the test output is reused under the program's bin folder.
            // For example, a base directory ending in bin/Release/ gives "Release", and the
            // program is then looked for in src/TortaTix.Wpf/bin/Release.
            var config = Path.GetFileName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\'));
            var src = Path.Combine(racine, dossier);
            var bin = Path.Combine(src, "bin", config);
            // Reference assemblies come from the NuGet package cache: NUGET_PACKAGES when set,
            // else the default .nuget/packages under the user profile, at the fixed package
            // version shown.
            var refs = Path.Combine(Environment.GetEnvironmentVariable("NUGET_PACKAGES") ?? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".nuget", "packages"),
                "microsoft.netframework.referenceassemblies.net48", "1.0.3", "build", ".NETFramework", "v4.8");
            // Facades are listed after the main folder, and GroupBy keeps the first file of each
            // name, so the main folder wins on duplicates. Keys are names without extension.
            var fichiers = Directory.GetFiles(refs, "*.dll").Concat(Directory.GetFiles(Path.Combine(refs, "Facades"), "*.dll"))
                .GroupBy(Path.GetFileName).Select(g => g.First()).ToDictionary(Path.GetFileNameWithoutExtension);
            // The program's own build output replaces any reference entry of the same name, so its
            // DLLs and exe resolve from bin.
            foreach (var f in Directory.GetFiles(bin, "*.dll").Concat(Directory.GetFiles(bin, "*.exe"))) fichiers[Path.GetFileNameWithoutExtension(f)] = f;
            // "mscorlib" is the core assembly name for .NET Framework. Types here are only
            // inspected, and no code from them runs.
            using (var mlc = new MetadataLoadContext(new PathAssemblyResolver(fichiers.Values), "mscorlib"))
            {
                // fichiers[programme] throws KeyNotFoundException when the program has not been
                // built.
                var verif = new Verificateur(mlc, mlc.LoadFromAssemblyPath(fichiers[programme]), fichiers);
                // Keys are paths relative to src, sorted so errors come in a stable order.
                // SetLineInfo is what lets Verifier read IXmlLineInfo.LineNumber.
                var docs = Directory.GetFiles(src, "*.xaml", SearchOption.AllDirectories).OrderBy(f => f).Select(f => f.Substring(src.Length + 1))
                    .ToDictionary(f => f, f => XDocument.Load(Path.Combine(src, f), LoadOptions.SetLineInfo));
                // a view with no DataContext of its own takes the one of each place it is used: go round until no new one appears
                for (int usages = -1; usages != verif.Usages.Sum(u => u.Value.Count);)
                {
                    usages = verif.Usages.Sum(u => u.Value.Count);
                    // Earlier passes ran with fewer known contexts, so only the errors of the
                    // final pass are kept.
                    verif.Erreurs.Clear();
                    foreach (var doc in docs)
                    {
                        verif.Fichier = doc.Key;
                        var classe = (string)doc.Value.Root.Attribute(XName.Get("Class", "http://schemas.microsoft.com/winfx/2006/xaml"));
                        // A view with recorded usages is walked once per context type. Other files
                        // are walked once with null, under which their bindings are skipped until
                        // a DataContext inside them gives a type.
                        var contextes = classe != null && verif.Usages.ContainsKey(classe) ? verif.Usages[classe].ToList() : new List<Type> { null };
                        foreach (var ctx in contextes) verif.Parcourir(doc.Value.Root, ctx);
                    }
                }
                Assert.True(verif.Erreurs.Count == 0, verif.Erreurs.Count + " bindings non résolus :\n" + string.Join("\n", verif.Erreurs));
            }
        }

        private class Verificateur
        {
            private const string Xaml = "http://schemas.microsoft.com/winfx/2006/xaml";
            private readonly MetadataLoadContext _mlc;
            private readonly Assembly _programme;
            private readonly Dictionary<string, string> _fichiers;
            /// <summary>
            /// Set by the caller before each Parcourir; becomes the "file:line" prefix of every
            /// error.
            /// </summary>
            public string Fichier;
            public readonly List<string> Erreurs = new List<string>();
            /// <summary>
            /// Key: full CLR name of a view class (namespace + element name); value: each
            /// DataContext type it was placed under.
            /// </summary>
            public readonly Dictionary<string, HashSet<Type>> Usages = new Dictionary<string, HashSet<Type>>();

            public Verificateur(MetadataLoadContext mlc, Assembly programme, Dictionary<string, string> fichiers)
            {
                _mlc = mlc; _programme = programme; _fichiers = fichiers;
            }

            // ctx: the DataContext's type of this element's parent (null: can't tell)
            public void Parcourir(XElement e, Type ctx)
            {
                var nom = e.Name.LocalName;
                var dc = e.Attributes().FirstOrDefault(a => a.Name.LocalName == "DataContext" && a.Name.NamespaceName == "");
                // dc is an unprefixed DataContext, and ddc a prefixed one such as d:DataContext.
                // The real one wins when both are present.
                var ddc = e.Attributes().FirstOrDefault(a => a.Name.LocalName == "DataContext" && a.Name.NamespaceName != "");
                // A bound DataContext is itself checked against the parent's context before it
                // replaces ctx.
                if (dc != null && dc.Value.StartsWith("{Binding")) Verifier(e, dc.Value, ctx);
                if (dc != null) ctx = TypeDe(e, dc.Value, ctx);
                else if (ddc != null) ctx = TypeDe(e, ddc.Value, ctx);
                // A template's DataType overrides any DataContext found on the same element.
                if ((nom == "DataTemplate" || nom == "HierarchicalDataTemplate") && e.Attribute("DataType") != null) ctx = TypeDe(e, e.Attribute("DataType").Value, ctx);

                var vue = Regex.Match(e.Name.NamespaceName, @"^clr-namespace:([\w.]+)$");
                // An element whose namespace is a clr-namespace without assembly=, and that names
                // a type of the program, is a view. The current context is recorded for it, but
                // only when that context is known.
                if (vue.Success && ctx != null && _programme.GetType(vue.Groups[1].Value + "." + nom) != null)
                {
                    if (!Usages.ContainsKey(vue.Groups[1].Value + "." + nom)) Usages[vue.Groups[1].Value + "." + nom] = new HashSet<Type>();
                    Usages[vue.Groups[1].Value + "." + nom].Add(ctx);
                }
                foreach (var a in e.Attributes().Where(a => a != dc && a.Name.NamespaceName == ""))
                {
                    if (a.Value.StartsWith("{Binding") || a.Value.StartsWith("{MultiBinding"))
                        Verifier(e, a.Value, ctx);
                }
                // Element-syntax <Binding Path=...> (as inside a MultiBinding) is checked, unless
                // it names its own source.
                if (nom == "Binding" && e.Attribute("Path") != null && e.Attribute("ElementName") == null && e.Attribute("RelativeSource") == null && e.Attribute("Source") == null)
                    Verifier(e, "{Binding " + e.Attribute("Path").Value + "}", ctx);

                // what an ItemsControl's item templates and columns see: the items of its ItemsSource
                var items = e.Attribute("ItemsSource") != null ? TypeElement(TypeDe(e, e.Attribute("ItemsSource").Value, ctx)) : null;
                var contenu = e.Attribute("Content") != null ? TypeDe(e, e.Attribute("Content").Value, ctx) : null;
                // DisplayMemberPath is a path on each item, so it is checked against the item
                // type.
                if (items != null && e.Attribute("DisplayMemberPath") != null) Verifier(e, "{Binding " + e.Attribute("DisplayMemberPath").Value + "}", items);
                foreach (var enfant in e.Elements())
                {
                    // Property elements such as "ListBox.ItemTemplate" give "ItemTemplate"; plain
                    // elements give null.
                    var propriete = enfant.Name.LocalName.Contains('.') ? enfant.Name.LocalName.Substring(enfant.Name.LocalName.IndexOf('.') + 1) : null;
                    // Item templates, columns and item container styles see the items type. This
                    // is null when there is no ItemsSource or its type cannot be told. A
                    // TabControl's ContentTemplate also shows an item. Any other ContentTemplate
                    // sees the bound Content.
                    if (propriete == "ItemTemplate" || propriete == "Columns" || propriete == "ItemContainerStyle") Parcourir(enfant, items);
                    else if (propriete == "ContentTemplate" && nom == "TabControl") Parcourir(enfant, items);
                    else if (propriete == "ContentTemplate") Parcourir(enfant, contenu);
                    // a template of no type sees what its property hands it (above), else what can't be told
                    else if (enfant.Name.LocalName == "DataTemplate" && enfant.Attribute("DataType") == null && !Regex.IsMatch(nom, @"\.(ItemTemplate|ContentTemplate|CellTemplate|CellEditingTemplate)$")) Parcourir(enfant, null);
                    else Parcourir(enfant, ctx);
                }
            }

            private void Verifier(XElement e, string valeur, Type ctx)
            {
                // MultiBinding attributes are skipped here; their child Binding elements are
                // checked one by one.
                if (valeur.StartsWith("{MultiBinding")) return;
                var parties = Arguments(valeur);
                if (parties.Any(p => Regex.IsMatch(p, @"^\s*(ElementName|RelativeSource|Source)\s*="))) return;
                // Takes the first positional argument or the Path= one. For example, "{Binding
                // Client.Nom, Mode=TwoWay}" gives "Client.Nom".
                var chemin = parties.Select(p => p.Trim()).FirstOrDefault(p => !p.Contains('=') || p.StartsWith("Path="));
                // "{Binding}" has no path, and a null ctx means the source is unknown; neither has
                // anything to check.
                if (chemin == null || ctx == null) return;
                chemin = chemin.StartsWith("Path=") ? chemin.Substring(5) : chemin;
                Suivre(ctx, chemin, out var manque);
                var erreur = $"{Fichier}:{((IXmlLineInfo)e).LineNumber}: {manque}";
                // The same element can be checked under several contexts and in every pass, so
                // identical messages are kept once.
                if (manque != null && !Erreurs.Contains(erreur)) Erreurs.Add(erreur);
            }

            // the arguments of a markup extension, split on the commas outside braces
            private static List<string> Arguments(string valeur)
            {
                // On the trimmed text, stripping the leading brace and taking length − 2
                // characters drops the closing brace. For example, "{Binding A, B}" becomes
                // "Binding A, B".
                var corps = valeur.Trim().TrimStart('{').Substring(0, valeur.Trim().Length - 2);
                // Removes the extension name, for example "Binding", and leaves only its
                // arguments.
                corps = Regex.Replace(corps, @"^\s*\S+\s*", "");
                var res = new List<string>(); var niveau = 0; var debut = 0;
                for (int i = 0; i < corps.Length; i++)
                {
                    if (corps[i] == '{') niveau++;
                    else if (corps[i] == '}') niveau--;
                    else if (corps[i] == ',' && niveau == 0) { res.Add(corps.Substring(debut, i - debut)); debut = i + 1; }
                }
                res.Add(corps.Substring(debut));
                return res.Where(p => p.Trim() != "").ToList();
            }

            // the type that a DataContext, DataType, ItemsSource or Content value gives, or null
            private Type TypeDe(XElement e, string valeur, Type ctx)
            {
                var v = valeur.Trim();
                // "{x:Static vm:Locator.Main}" resolves vm:Locator by prefix, then gives the type
                // of its member Main.
                var m = Regex.Match(v, @"^\{x:Static\s+(?:Member=)?([\w:.]+)\}$");
                if (m.Success)
                {
                    var point = m.Groups[1].Value.LastIndexOf('.');
                    var t = Resoudre(e, m.Groups[1].Value.Substring(0, point));
                    return t == null ? null : TypeMembre(Membre(t, m.Groups[1].Value.Substring(point + 1)));
                }
                // Also matches trailing arguments, such as ", IsDesignTimeCreatable=True" on
                // DesignInstance.
                m = Regex.Match(v, @"^\{(?:x:Type|d:DesignInstance)\s+(?:Type=|TypeName=)?([\w:.]+)(?:,.*)?\}$");
                if (m.Success) return Resoudre(e, m.Groups[1].Value);
                // A bare "prefix:Type" value, as DataType usually holds.
                if (Regex.IsMatch(v, @"^[\w]+:[\w.]+$")) return Resoudre(e, v);
                if (!v.StartsWith("{Binding") || ctx == null) return null;
                var parties = Arguments(v);
                // Unlike Verifier, a Converter makes the result unknown, since the converted
                // value's type cannot be told from the path.
                if (parties.Any(p => Regex.IsMatch(p, @"^\s*(ElementName|RelativeSource|Source|Converter)\s*="))) return null;
                var chemin = parties.Select(p => p.Trim()).FirstOrDefault(p => !p.Contains('=') || p.StartsWith("Path="));
                // A binding with no path hands on the whole context.
                if (chemin == null) return ctx;
                return Suivre(ctx, chemin.StartsWith("Path=") ? chemin.Substring(5) : chemin, out _);
            }

            // the type a path leads to from ctx, segment by segment (an indexer gives the item type), or null where it can't
            // be told: an attached property "(...)", or a segment typed object or interface (its runtime type decides)
            private static Type Suivre(Type ctx, string chemin, out string manque)
            {
                manque = null;
                var type = ctx;
                // Tokens are words, bracketed indexers and any other single non-dot character. For
                // example, "Items[0].Nom" gives "Items", "[0]", "Nom", while "(" ends the walk
                // with null.
                foreach (Match seg in Regex.Matches(chemin, @"\w+|\[[^\]]*\]|[^.\s]"))
                {
                    // From the second segment on, a type that is object or an interface stops the
                    // walk without an error; the starting ctx itself is exempt.
                    if (type == null || (type != ctx && (type.FullName == "System.Object" || type.IsInterface))) return null;
                    // An indexer segment takes the first indexed property's type, else the T of
                    // IEnumerable<T>.
                    if (seg.Value.StartsWith("[")) type = type.GetProperties().FirstOrDefault(p => p.GetIndexParameters().Length > 0)?.PropertyType ?? TypeElement(type);
                    else if (!Regex.IsMatch(seg.Value, @"^\w+$")) return null;
                    else if (Membre(type, seg.Value) == null) { manque = $"{seg.Value} n'est pas un membre de {type.Name}"; return null; }
                    else type = TypeMembre(Membre(type, seg.Value));
                    // WPF reads a Nullable<T> boxed: as its T
                    type = type != null && type.IsGenericType && type.GetGenericTypeDefinition().FullName == "System.Nullable`1" ? type.GetGenericArguments()[0] : type;
                }
                return type;
            }

            private Type Resoudre(XElement e, string nomQualifie)
            {
                // Expects "prefix:Name". The prefix is looked up in the XAML namespaces in scope
                // at e, and dots in Name become '+' for nested CLR types.
                var deux = nomQualifie.Split(':');
                if (deux.Length != 2) return null;
                var ns = e.GetNamespaceOfPrefix(deux[0])?.NamespaceName ?? "";
                var m = Regex.Match(ns, @"^clr-namespace:([\w.]+)(?:;assembly=([\w.]+))?$");
                if (!m.Success) return null;
                // With assembly=, that assembly is loaded only if it is in the file map. Without
                // assembly=, the program itself is searched.
                var asm = m.Groups[2].Success ? (_fichiers.ContainsKey(m.Groups[2].Value) ? _mlc.LoadFromAssemblyPath(_fichiers[m.Groups[2].Value]) : null) : _programme;
                return asm?.GetType(m.Groups[1].Value + "." + deux[1].Replace('.', '+'));
            }

            private static MemberInfo Membre(Type t, string nom)
            {
                // Walks from the most derived type down the base chain, with DeclaredOnly, so a
                // hiding member wins. Only public members are seen.
                for (var b = t; b != null; b = b.BaseType)
                {
                    var m = b.GetMember(nom, BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static | BindingFlags.DeclaredOnly).FirstOrDefault();
                    if (m != null) return m;
                }
                // Interfaces have no BaseType, so their inherited interfaces are searched instead.
                return t.IsInterface ? t.GetInterfaces().Select(i => Membre(i, nom)).FirstOrDefault(m => m != null) : null;
            }

            /// <summary>
            /// Gives null for methods, events and anything else that is neither a property nor a
            /// field.
            /// </summary>
            private static Type TypeMembre(MemberInfo m) => (m as PropertyInfo)?.PropertyType ?? (m as FieldInfo)?.FieldType;

            // T of the IEnumerable<T> a type is, or null
            private static Type TypeElement(Type t)
            {
                if (t == null) return null;
                // A type's GetInterfaces does not include the type itself, so an IEnumerable<T>
                // interface has to be matched directly. A string yields char.
                var ie = (t.IsInterface && t.IsGenericType && t.GetGenericTypeDefinition().FullName == "System.Collections.Generic.IEnumerable`1") ? t
                    : t.GetInterfaces().FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition().FullName == "System.Collections.Generic.IEnumerable`1");
                return ie?.GetGenericArguments()[0];
            }
        }
    }
}

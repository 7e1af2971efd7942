namespace Welvovo.FontWelvovo
{
    using System;
    using System.CodeDom.Compiler;
    using System.Diagnostics;
    using System.Windows.Markup;

    [GeneratedCode("Microsoft.VisualStudio.TextTemplating85F4AC164CF4ED395670DB979F5D1EE0A0F42130CF2DF111E96610087D8386348D3FD316773BD9024B789EB13B2F1D72923B3BDC4EB31550A023E7DC064426AD.GeneratedTextTransformation", "1.0.0.0"), DebuggerNonUserCode]
    [MarkupExtensionReturnType(typeof(string))]
    public class IconExtension : MarkupExtension
    {
        public IconExtension()
        {
        }

        public IconExtension(FontWelvovoIconEnum icon)
        {
            this.Icon = icon;
        }

        [ConstructorArgument("icon")]
        public FontWelvovoIconEnum Icon { get; set; }

        public override object ProvideValue(IServiceProvider serviceProvider) => ((char)this.Icon)
                                                                                          .ToString();
    }
}

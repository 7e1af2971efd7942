/*
 * Reads and writes a flat XML settings file next to the application, where each child of the root
 * element is one setting named by its tag. Both methods reload the shared XmlDocument from disk
 * before use, so each call sees the current file. Errors are logged and tracked rather than
 * thrown.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace TortaTix.Wpf.Helpers
{
    public static class ConfigHelper
    {
        #region Attributs
        /// <summary>
        /// BaseDirectory is the application's folder, not the working directory.
        /// </summary>
        static string _pathParametresV2 = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "parametresV2.xml");
        /// <summary>
        /// Shared by reads and saves; it holds whichever file content was loaded last.
        /// </summary>
        static XmlDocument _doc = new XmlDocument();
        #endregion

        #region Version 2

        /// <summary>
        /// Méthode utilisée pour récupérer les paramètres
        /// </summary>
        public static Dictionary<string, string> GetParametresV2()
        {
            // Returned on every path, so callers get an empty dictionary when the file is missing
            // or unreadable.
            Dictionary<string, string> _dico = new Dictionary<string, string>();

            try
            {
                if (File.Exists(_pathParametresV2))
                {
                    _doc.Load(_pathParametresV2);
                    var root = _doc.DocumentElement;
                    if (root.HasChildNodes)
                    {
                        for (int i = 0; i < root.ChildNodes.Count; i++)
                        {
                            string name = root.ChildNodes[i].Name;
                            string paramValue;

                            paramValue = GetChildNodes(root, i);

                            // A repeated tag makes Add throw; the catch then returns the entries
                            // gathered before it.
                            _dico.Add(name, paramValue);

                        }
                    }

                    return _dico;
                }
                else
                {
                    return _dico;
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                return _dico;
            }
        }

        /// <summary>
        /// Returns the text of the i-th child. An empty PortProxy becomes "0", so callers can still
        /// parse the port as an integer.
        /// </summary>
        private static string GetChildNodes(XmlElement root, int i)
        {
            string value;
            if (root.ChildNodes[i].Name == "PortProxy")
            {
                value = root.ChildNodes[i].InnerText ?? String.Empty;

                if (String.IsNullOrEmpty(value))
                {
                    value = 0.ToString();
                }


            }
            else
            {
                value = root.ChildNodes[i].InnerText ?? String.Empty;
            }

            return value;
        }

        /// <summary>
        /// Does nothing when the file does not exist. The name is evaluated as an XPath expression
        /// relative to the root, so it should be a plain element name.
        /// </summary>
        public static void SaveParamInParametresV2(string name, string value)
        {
            try
            {
                if (File.Exists(_pathParametresV2))
                {
                    _doc.Load(_pathParametresV2);
                    var root = _doc.DocumentElement;

                    // A missing setting is appended as a new child element; an existing one has
                    // its text replaced.
                    if (root.SelectSingleNode(name) == null)
                    {
                        var param = _doc.CreateNode(XmlNodeType.Element, name, null);
                        param.InnerText = value;
                        root.AppendChild(param);

                    }
                    else
                    {
                        root.SelectSingleNode(name).InnerText = value;
                    }
                    // Writes the whole document back over the file.
                    _doc.Save(_pathParametresV2);
                }
            }
            catch (Exception ex)
            {

                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }

        }
        #endregion
    }
}

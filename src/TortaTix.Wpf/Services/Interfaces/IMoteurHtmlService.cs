/*
 * Declares the engine that fills HTML report templates. ReplaceHtmlDatas takes an HtmlAgilityPack
 * document, the study and the selected hypothesis items to fill the template nodes. ReplaceNode
 * writes one value into an HtmlNode tagged with its EidentifiantsNode kind. The graph type strings
 * select which chart path GetGraphAPPath returns for a hypothesis.
 */
using GalaSoft.MvvmLight;
using HtmlAgilityPack;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Media;
using GalaSoft.MvvmLight.Messaging;
using System.Windows;
using TortaTix.Wpf.Views;
using System.Windows.Interop;
using Welvovo.Model.CalculPointsArccoAgirc;
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using System.Windows.Media.Media3D;
using Microsoft.Win32;
using Bitmap = System.Drawing.Bitmap;
using Color = System.Drawing.Color;
using Point = System.Windows.Point;
using Rectangle = System.Drawing.Rectangle;
using SolidBrush = System.Drawing.SolidBrush;
using TortaTix.Wpf.Model;
using System.Net.NetworkInformation;
using System.Web;
using System.Windows.Documents;
using TortaTix.Wpf.ViewModels;

namespace TortaTix.Wpf.Services.Interfaces
{
    /// <summary>
    /// Both replace members return void, so their effect reaches the caller only through the
    /// HtmlDocument or HtmlNode it passed in. zoomRIS defaults to false.
    /// </summary>
    public interface IMoteurHtmlService
    {

        #region TypeGraphs
        /// <summary>
        /// Each of these strings is meant for the typeGraph argument of GetGraphAPPath.
        /// </summary>
        string TypeGraphAPIJ { get; }
        string TypeGraphAPInval { get; }
        string TypeGraphAPDC { get; }
        string TypeGraphAPRenteConj { get; }
        string TypeGraphAPRenteOrphan { get; }
        #endregion


        /// <summary>
        /// Methode permettant de remplacer les zones de texte par des nodes contenant comme proprietes
        /// InnerHtml les valeurs de tmp_documents
        /// </summary>
        void ReplaceHtmlDatas(HtmlDocument htmlDocument, Etude etude, List<ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes, ETypesDeDocument typeDocument, bool zoomRIS = false);

        /// <summary>
        /// Methode permettant de remplacer l'attribut value de nodeToReplace
        /// </summary>
        /// <param name="nodeToReplace">Le node à modifier </param>
        /// <param name="valeur">La nouvelle valeur à mettre dans le node</param>
        void ReplaceNode(Tuple<EidentifiantsNode, HtmlNode> nodeToReplace, string valeur);

        /// <summary>
        /// Takes one of the TypeGraph strings above and returns a path string for that hypothesis's
        /// chart.
        /// </summary>
        string GetGraphAPPath(Hypothese selectedHypothese, string typeGraph);
    }
}

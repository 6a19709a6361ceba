/*
 * Builds and copies a two-part tree of the analysis components an attribute, assumption or
 * indicator is linked to, for display in a Windows Forms TreeView. The constructor collects the
 * root element's immediate dependents and precedents as sorted name strings. DisplayDependencies
 * turns each list into a header node whose children are those names. Each child in turn gets
 * grandchildren from GetChildNodes, which parses the name back into an element and fetches its
 * full link list. CopyTreeView writes the first three tree levels to the clipboard as tab-indented
 * text.
 */
using System;
using RenmeLix.Utility;
using System.Collections;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using ESRI.ArcGIS.Framework;

namespace RenmeLix.AnalysisUI
{
    public class DependenciesTreeView
    {
        /// <summary>
        /// Assigned by GetDependents and GetPrecendents when their lookup finds no links, so it
        /// holds whichever of the two ran last.
        /// </summary>
        private string _rootElementNullMessage = string.Empty;
        private ArrayList _rootDeps;
        private ArrayList _rootPreds;
        private ICVElement _rootElement;
        private ICVAnalysis _analysis;

        /// <summary>
        /// Precedents are gathered before dependents, and both use immediate links only. _analysis
        /// is set last, so GetChildNodes can run only after construction; the cast means
        /// rootElement must also be an ICVAnalysisComponent.
        /// </summary>
        public DependenciesTreeView(ICVElement rootElement)
        {
            _rootDeps = new ArrayList();
           _rootElement = rootElement;
          _rootPreds = GetPrecendents(_rootElement, true);
          _rootDeps = GetDependents(_rootElement, true);
          _analysis = ((ICVAnalysisComponent)_rootElement).Analysis;
        }

        public ArrayList RootDependents
        {
            get { return _rootDeps; }
            set { _rootDeps = value; }
        }

        public ArrayList RootPrecendents
        {
            get { return _rootPreds; }
            set { _rootPreds = value; }
        }

        /// <summary>
        /// Asks the element for its dependents of every component type and turns each into its full
        /// name with GUIHelper, then sorts the names. With immediateChildrenOnly false it collects
        /// more than one level of links, as GetChildNodes uses it. An element with no links yields
        /// an empty list.
        /// </summary>
        private ArrayList GetDependents(ICVElement element, bool immediateChildrenOnly)
        {
            ArrayList listOfLinkedComponents = element.GetLinked(ecv_LinkType.Dependents, null,
                ecv_ComponentType.All, immediateChildrenOnly).GetComponentList();
            ArrayList dependents = new ArrayList();
           //start fresh
            if (listOfLinkedComponents.Count > 0)
            {
                foreach (ICVAnalysisComponent component in listOfLinkedComponents)
                {
                   dependents.Add(GUIHelper.GetFQElementName(component));
                }
                dependents.Sort();
            }
            //message for no linked components
            else if (listOfLinkedComponents.Count == 0)
            {
                _rootElementNullMessage = "This assumption is used by no analysis componenets." + Environment.NewLine;
            }
            return dependents;
        }

        /// <summary>
        /// Mirror of GetDependents for the precedent link type. It also returns a sorted list of
        /// full names, or an empty list when there are none.
        /// </summary>
        private ArrayList GetPrecendents(ICVElement element, bool immediateChildrenOnly)
        {
            ArrayList listOfLinkedComponents = element.GetLinked(ecv_LinkType.Precedents, null,
                ecv_ComponentType.All, immediateChildrenOnly).GetComponentList();
            ArrayList precedents = new ArrayList();
            //start fresh
            if (listOfLinkedComponents.Count > 0)
            {
                foreach (ICVAnalysisComponent component in listOfLinkedComponents)
                {
                    precedents.Add(GUIHelper.GetFQElementName(component));
                }
                precedents.Sort();
            }
            //message for no linked components
            else if (listOfLinkedComponents.Count == 0)
            {
                _rootElementNullMessage = Environment.NewLine + "This assumption makes use of no analysis components.";
            }
            return precedents;
        }

        /// <summary>
        /// Expects an empty TreeView, because header nodes are reached by index from 0 rather than
        /// by reference.
        /// </summary>
        public void DisplayDependencies(IWin32Window owner, TreeView tvDependencies)
        {
            string parentNodeText0 = string.Empty;
            string parentNodeText1 = string.Empty;
            string depNullMessage = string.Empty;
            string pcolNullMessage = string.Empty;
            ArrayList dependents = new ArrayList();
            ArrayList dependentsChildren = new ArrayList();
            ArrayList precedents = new ArrayList();
            ArrayList precedentsChildren = new ArrayList();

            int baseIndex = 0;

            try
            {
                // Any other component type leaves the header texts and messages empty, so headers
                // would show blank text.
                if (((ICVAnalysisComponent)_rootElement).ComponentType == ecv_ComponentType.Attribute)
                {
                    parentNodeText0 = RenmeLix.Utility.CVResourceLoader.LoadString("str_attributedependencies");
                    parentNodeText1 = RenmeLix.Utility.CVResourceLoader.LoadString("str_attributeprecedents");
                    depNullMessage = "This attribute makes use of no analysis components.";
                    pcolNullMessage = "This attribute is used by no analysis components.";
                }

                else if (((ICVAnalysisComponent)_rootElement).ComponentType == ecv_ComponentType.Assumption)
                {
                    parentNodeText0 = RenmeLix.Utility.CVResourceLoader.LoadString("str_assumptiondependencies");
                    parentNodeText1 = RenmeLix.Utility.CVResourceLoader.LoadString("str_assumptionprecendents");
                    depNullMessage = "This assumption makes use of no analysis components.";
                    pcolNullMessage = "This assumption is used by no analysis components.";
                }
                else if (((ICVAnalysisComponent)_rootElement).ComponentType == ecv_ComponentType.Indicator)
                {

                    parentNodeText0 = RenmeLix.Utility.CVResourceLoader.LoadString("str_indicatordependencies");
                    parentNodeText1 = RenmeLix.Utility.CVResourceLoader.LoadString("str_indicatorprecedents");
                    depNullMessage = "This indicator makes use of no analysis components.";
                    pcolNullMessage = "This indicator is used by no analysis components.";
                }

                // Updates are suspended so the many Add calls repaint once at EndUpdate.
                tvDependencies.BeginUpdate();

                //FIRST - SHOW THE DEPENDENTS
                if ((RootDependents.Count > 0))
                {
                    // The dependents header always lands at index 0; without dependents a message
                    // node takes that slot instead, which keeps later indexes the same.
                    tvDependencies.Nodes.Add(parentNodeText0);
                    tvDependencies.Nodes[baseIndex].Expand(); // expand the root nodes

                    foreach (string dep in RootDependents)
                    {
                        tvDependencies.Nodes[baseIndex].Nodes.Add(new TreeNode(dep, GetChildNodes(dep, ecv_LinkType.Dependents)));
                    }

                }
                else
                {
                    // With no dependents the root is used by nothing, so the "is used by" message
                    // fills this slot.
                    tvDependencies.Nodes.Add(new TreeNode(pcolNullMessage));
                }

                //SECOND - SHOW THE PRECEDENTS
                if (((ICVAnalysisComponent)_rootElement).ComponentType != ecv_ComponentType.Assumption)
                {
                    //second empty line of text in between precedents and dependents parents
                    tvDependencies.Nodes.Add(string.Empty);
                    // baseIndex now points at the blank spacer, so the increment below moves it
                    // onto the precedents header. Trace for an indicator with both lists: header
                    // 0, blank 1, precedents header 2. For an assumption, with no spacer, the
                    // precedents header is at 1.
                    baseIndex += 1;
                }

               if ((RootPrecendents.Count > 0))
                {
                    tvDependencies.Nodes.Add(parentNodeText1);
                    baseIndex += 1;
                    tvDependencies.Nodes[baseIndex].Expand();

                    foreach (string prec in RootPrecendents)
                        {
                        tvDependencies.Nodes[baseIndex].Nodes.Add(new TreeNode(prec, GetChildNodes(prec, ecv_LinkType.Precedents)));
                        }
                    }

                else
                {
                    //assumptions do not show a "no precendents" message
                    if (((ICVAnalysisComponent)_rootElement).ComponentType != ecv_ComponentType.Assumption)
                    {
                       // With no precedents the root makes use of nothing, so the "makes use of"
                       // message is added here.
                       tvDependencies.Nodes.Add(new TreeNode(depNullMessage));
                    }
                }

                tvDependencies.EndUpdate();
                }//end try
            catch (System.Exception ex)
            {
                // Errors in the cast, the resource loading or the child lookups are reported to
                // the owner window rather than thrown.
                CVError.ShowError(owner,"Error displaying dependencies: " + ex.Message, ex.StackTrace);
            }
        }

        /// <summary>
        /// Rebuilds an element from a full name of the form Type:...:Name and returns one TreeNode
        /// per linked name. For "Attribute:Roads:Width", firstColon is 9 and lastColon is 15, so
        /// the type is "Attribute", the name is "Width" and the layer is "Roads".
        /// </summary>
        public TreeNode[] GetChildNodes(string componentFullName, ecv_LinkType linkType)
        {
            ICVElement Element = null; //Used in GetDependents and GetPrecendents
            string attributeLayerName = String.Empty;
            //componentType is used after un-packaging
            int firstColon = componentFullName.IndexOf(":");
            int lastColon = componentFullName.LastIndexOf(":");
            // IndexOf starting at firstColon finds that same colon, so secondColon equals
            // firstColon. The layer name is therefore everything between the first and last
            // colons.
            int secondColon = componentFullName.IndexOf(":", firstColon);
            string componentType = componentFullName.Substring(0, firstColon);
            string componentName = componentFullName.Substring(lastColon + 1);
            TreeNode[] childNodes = new TreeNode[0];

            if (componentType == "Attribute")
            {
                attributeLayerName = componentFullName.Substring(secondColon + 1, lastColon - secondColon - 1);
          }

            switch (componentType)
            {
                // Only these three type prefixes are handled; any other leaves Element null, and
                // an empty array is returned.
                case "Assumption":
                    Element = _analysis.Assumptions[componentName];
                    break;
                case "Indicator":
                    Element = _analysis.Indicators[componentName];
                    break;
                case "Attribute":
                    Element = _analysis.Layers[attributeLayerName].Attributes[componentName];
                    break;
            }//end switch

            if (Element != null)
            {
                int index = 0;

                if (linkType == ecv_LinkType.Dependents)
                {
                    // Passing false asks for the element's full dependent chain, not just its
                    // immediate links.
                    ArrayList deps = GetDependents(Element, false);
                    // The array is sized to the sorted list, so the nodes keep the alphabetical
                    // order.
                    childNodes = new TreeNode[deps.Count];
             
                    foreach (string dep in deps)
                    {
                        childNodes[index] = new TreeNode(dep);
                        index++;
                    }
                }

                else if (linkType == ecv_LinkType.Precedents)
                {
                    ArrayList predecs = GetPrecendents(Element, false);
                    childNodes = new TreeNode[predecs.Count];
                 
                    foreach (string pred in predecs)
                    {
                        childNodes[index] = new TreeNode(pred);
                        index++;
                    }
                }
            }
            return childNodes;
        }

        /// <summary>
        /// Each top-level node becomes its text plus its indented children, followed by a blank
        /// line between groups. Nodes deeper than grandchildren are not written.
        /// </summary>
        public void CopyTreeView(TreeView tv)
        {
            string treeViewAll = string.Empty;
            ArrayList topTreeNodes = new ArrayList();

            foreach (TreeNode tn in tv.Nodes)
            {
                //top level nodes
                string rootNode = tn.Text + Environment.NewLine;
                //create child nodes
                rootNode += CopyNode(tn);
                rootNode += Environment.NewLine;
                //list of top tree nodes and their children
                topTreeNodes.Add(rootNode);
            }

            foreach (string nodeText in topTreeNodes)
            {
                //add list item text
                treeViewAll += nodeText;
            }

            //set the clipboard text
            Clipboard.SetText(treeViewAll);
        }

        private string CopyNode(TreeNode tn)
        {
            string childNode = string.Empty;

            foreach (TreeNode item in tn.Nodes)
            {
                // Children get one tab, and each is followed at once by its own children from
                // CopyChildNode.
                childNode = childNode + "\t" + item.Text + Environment.NewLine;
                childNode += CopyChildNode(item);
            }

            return childNode;
        }

        /// <summary>
        /// Writes only the direct children of the node, with two tabs each, and goes no deeper.
        /// </summary>
        private string CopyChildNode(TreeNode childNode)
        {
            string copyChild = string.Empty;

            foreach (TreeNode item in childNode.Nodes)
            {
                copyChild = copyChild + "\t\t" + item.Text + Environment.NewLine;
            }

            return copyChild;
        }
    }
}

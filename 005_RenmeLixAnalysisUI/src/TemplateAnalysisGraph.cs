/*
 * Builds two trees of template components over one shared root and a dependency graph over the
 * same nodes, then pushes create flags and alignment choices through them. The constructor must
 * call CreateGraph, CreateCatGraph and CreateLinks in that order. CreateCatGraph reuses the
 * component nodes that CreateGraph registered, and CreateLinks resolves components through those
 * nodes. SetFlag moves a flag down a subtree and along in-links or out-links, then RecalcCreated
 * derives each ancestor's flag from its children in both trees and raises NodeFlagSet. SetAlign,
 * TryAlignLayers and TryAlignFields score template layers and fields against the current analysis
 * or a geodatabase table.
 */
using System;
using System.Collections;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
	public class TemplateAnalysisGraph
	{
		/// <summary>
		/// Source of every layer, category, attribute, assumption, indicator, alert and chart
		/// placed in the trees.
		/// </summary>
		private RenmeLix.Analysis.ICVAnalysis _Template=null;
		/// <summary>
		/// Its Layers collection supplies the candidates that FindMatchingLayer scores during
		/// TryAlignLayers.
		/// </summary>
		private RenmeLix.Analysis.ICVAnalysis _CurrentAnalysis=null;
		/// <summary>
		/// Root shared by both trees: its ChildNodes hold the normal tree's type groups and its
		/// CatChildNodes hold the category nodes of the category tree.
		/// </summary>
		private TemplateGraphNode _BaseNode=null;

		public delegate void NodeFlagSetEventHandler(object sender, TemplateNodeEventArgs e);

		/// <summary>
		/// Raised after a node's CreateFlag is written by SetAllCreate, SetFlag, SetLayerFlag or
		/// RecalcCreated, with that node in the event arguments.
		/// </summary>
		public event TemplateAnalysisGraph.NodeFlagSetEventHandler NodeFlagSet;
		protected void OnNodeFlagSet(TemplateNodeEventArgs e)
		{
			if (NodeFlagSet != null)
				NodeFlagSet(this, e);
		}

		/// <summary>
		/// Every node made by NewNode, i.e. the whole normal tree; GetNode(comp) scans this list in
		/// insertion order and returns the first node holding the component.
		/// </summary>
		private ArrayList _Nodes = new ArrayList();
		/// <summary>
		/// Every node attached to the category tree, including normal-tree attribute and component
		/// nodes that NewCatNode reuses, so such a node is in both lists.
		/// </summary>
		private ArrayList _CatNodes = new ArrayList();

		public TemplateAnalysisGraph(ICVAnalysis template, bool bOnlyUsed, ICVAnalysis analysis)
		{
			_Template = template;
			_CurrentAnalysis = analysis;

			// CreateCatGraph looks up attribute and component nodes in _Nodes, and CreateLinks
			// needs both trees complete, so this order cannot be changed.
			CreateGraph(bOnlyUsed);
			CreateCatGraph(bOnlyUsed);
			CreateLinks();
		}

		public TemplateGraphNode BaseNode
		{
			get {return _BaseNode;}
		}

		/// <summary>
		/// A null comp resolves the start node by type and category, otherwise by component, and
		/// then collects dependents transitively.
		/// </summary>
		public ArrayList GetDependents(ICVAnalysisComponent comp, ICVCategory category, ecv_ComponentType type)
		{
			TemplateGraphNode node=null;
			ArrayList dependents=new ArrayList();
			
			if (comp==null)
				node= GetNode(type, category);
			else
				node = GetNode(comp, category);

			GetDependents(node, type, dependents);

			return dependents;
		}

		public ArrayList GetDependents(TemplateGraphNode node, ecv_ComponentType type)
		{
			ArrayList dependents=new ArrayList();

			GetDependents(node, type, dependents);

			return dependents;
		}

		/// <summary>
		/// Follows OutLinks depth first through the whole reachable graph; the type filter only
		/// decides what enters the result, so non-matching nodes are still walked through. Each
		/// node is added once even when several paths reach it, in the order first reached.
		/// </summary>
		private void GetDependents(TemplateGraphNode node, ecv_ComponentType type, ArrayList dependents)
		{
			foreach (TemplateGraphNode node2 in node.OutLinks)
			{
				if ((type==ecv_ComponentType.All)||(node2.Component.ComponentType == type))
				{
					if (!dependents.Contains(node2))
						dependents.Add(node2);
				}
				GetDependents(node2, type, dependents);
			}
		}

		public ArrayList GetPrecedents(ICVAnalysisComponent comp, ICVCategory category, ecv_ComponentType type)
		{
			TemplateGraphNode node=null;
			ArrayList dependents=new ArrayList();
			
			if (comp==null)
				node= GetNode(type, category);
			else
				node = GetNode(comp, category);

			GetPrecedents(node, type, dependents);

			return dependents;
		}

		public ArrayList GetPrecedents(TemplateGraphNode node, ecv_ComponentType type)
		{
			ArrayList dependents=new ArrayList();
			GetPrecedents(node, type, dependents);
			return dependents;
		}

		/// <summary>
		/// Mirror of the dependents walk that follows InLinks, collecting every transitive
		/// precedent once.
		/// </summary>
		private void GetPrecedents(TemplateGraphNode node, ecv_ComponentType type, ArrayList precedents)
		{
			foreach (TemplateGraphNode node2 in node.InLinks)
			{
				if ((type==ecv_ComponentType.All)||(node2.Component.ComponentType == type))
				{
					if (!precedents.Contains(node2))
						precedents.Add(node2);
				}

				GetPrecedents(node2, type, precedents);
			}
		}

		public ArrayList GetChildren(ICVAnalysisComponent comp, ICVCategory category, ecv_ComponentType type)
		{
			TemplateGraphNode node=null;
			ArrayList dependents=new ArrayList();
			
			if (comp==null)
				node= GetNode(type, category);
			else
				node = GetNode(comp, category);

			GetChildren(node, type, dependents);

			return dependents;
		}

		public ArrayList GetChildren(TemplateGraphNode node, ecv_ComponentType type)
		{
			return GetChildren(node, type, ecv_TemplateGraphTreeType.Normal);
		}

		/// <summary>
		/// The Normal tree walks ChildNodes; any other value walks CatChildNodes through
		/// GetChildrenByCategory.
		/// </summary>
		public ArrayList GetChildren(TemplateGraphNode node, ecv_ComponentType type, ecv_TemplateGraphTreeType tree)
		{
			if (tree==ecv_TemplateGraphTreeType.Normal)
			{
				ArrayList dependents=new ArrayList();
				GetChildren(node, type, dependents);
				return dependents;
			}
			else
				return GetChildrenByCategory(node, type);
		}

		/// <summary>
		/// Collects the whole subtree below node through ChildNodes, not just direct children,
		/// skipping nodes already listed.
		/// </summary>
		private void GetChildren(TemplateGraphNode node, ecv_ComponentType type, ArrayList children)
		{
			foreach (TemplateGraphNode node2 in node.ChildNodes)
			{
				if ((type==ecv_ComponentType.All)||(node2.ComponentType == type))
				{
					if (!children.Contains(node2))
						children.Add(node2);
				}
			
				GetChildren(node2, type, children);
			}
		}

		public ArrayList GetChildrenByCategory(TemplateGraphNode node, ecv_ComponentType type)
		{
			ArrayList dependents=new ArrayList();
			GetChildrenByCategory(node, type, dependents);
			return dependents;
		}

		/// <summary>
		/// Same walk as GetChildren but through CatChildNodes, so in the category tree the result
		/// spans category, type group, layer and attribute levels.
		/// </summary>
		private void GetChildrenByCategory(TemplateGraphNode node, ecv_ComponentType type, ArrayList children)
		{
			foreach (TemplateGraphNode node2 in node.CatChildNodes)
			{
				if ((type==ecv_ComponentType.All)||(node2.ComponentType == type))
				{
					if (!children.Contains(node2))
						children.Add(node2);
				}
			
				GetChildrenByCategory(node2, type, children);
			}
		}

		/// <summary>
		/// All with no category gives the root. Otherwise the root's last child with the given type
		/// becomes the result, and a category then swaps in the child of that group whose Component
		/// is the category. Example: Indicator with category A yields the A node under the
		/// Indicator group. Under the Layer group the children are layer nodes, so a category
		/// argument leaves the group node as the result.
		/// </summary>
		public TemplateGraphNode GetNode(ecv_ComponentType type, ICVCategory category)
		{
			TemplateGraphNode node=null;
			TemplateGraphNode foundNode=null;

			if ((type== ecv_ComponentType.All)&&(category==null))
				return _BaseNode;

			// find appropriate node in the tree
			foreach (TemplateGraphNode node2 in _BaseNode.ChildNodes)
			{
				node=node2;
				if (node2.ComponentType == type)
					foundNode=node2;

			}

			node = foundNode;
			
			if (category != null)
			{
				foreach (TemplateGraphNode node2 in foundNode.ChildNodes)
				{
					if (node2.Component == category)
						node = node2;
				}
			}

			return node;
		}

		public TemplateGraphNode GetNode(ecv_ComponentType type)
		{
			return GetNode(type, null);
		}

		/// <summary>
		/// Maps an external tree node back to the graph node whose TreeNodes collection holds it,
		/// checking normal-tree nodes before category-tree nodes; null if none holds it.
		/// </summary>
		public TemplateGraphNode GetNode(TemplateNode treenode)
		{
			foreach (TemplateGraphNode node in _Nodes)
			{
				if (node.TreeNodes.Contains(treenode))
					return node;
			}
			foreach (TemplateGraphNode node in _CatNodes)
			{
				if (node.TreeNodes.Contains(treenode))
					return node;
			}
			return null;
		}

		public TemplateGraphNode GetNode(ICVAnalysisComponent comp)
		{
			return GetNode(comp, null);
		}
		
		/// <summary>
		/// Three cases: only a category matches a direct child of the root; a layer with a category
		/// returns that category's node under the layer's normal-tree node; anything else is a
		/// linear scan of _Nodes that ignores the category argument.
		/// </summary>
		public TemplateGraphNode GetNode(ICVAnalysisComponent comp, ICVCategory category)
		{
			if ((comp==null)&&(category==null))
				return _BaseNode;

			// first deal with category objects 
			if (comp==null)
			{
				foreach (TemplateGraphNode node in _BaseNode.ChildNodes)
				{
					if (node.Component == category)
						return node;
				}
			}

			else if ((category!=null)&&(comp.ComponentType == ecv_ComponentType.Layer))
			{
				// The inner call takes the component-only branch, which returns the layer's
				// normal-tree node; no match here leaves the method returning null.
				foreach (TemplateGraphNode node in GetNode(comp, null).ChildNodes)
				{
					if (node.Component == category)
						return node;
				}
			}

			// now deal with other objects
			else 
			{
				// Category-tree layer copies live only in _CatNodes, so this scan finds a layer's
				// normal-tree node.
				foreach (TemplateGraphNode node in _Nodes)
				{
					if (node.Component == comp)
						return node;
				}
			
				// Geometry attributes are never given nodes by CreateGraph, so a lookup for one
				// falls back to its layer's node.
				if ((comp.ComponentType==ecv_ComponentType.Attribute)&&
					(((ICVAttribute) comp).DataType==ecv_FieldType.Geometry))
				{
					// theme fields will not be represented as nodes,
					// find the layer instead
					ICVAttribute attribute=(ICVAttribute) comp;
					return GetNode(attribute.Layer);
				}
			}

			return null;
		}

		/// <summary>
		/// Finds the top-level category node of the category tree, or null.
		/// </summary>
		public TemplateGraphNode GetCatNode(ICVCategory category)
		{
			foreach (TemplateGraphNode node2 in _BaseNode.CatChildNodes)
			{
				if (node2.Component == category)
					return node2;
			}

			return null;
		}

		/// <summary>
		/// A null category defers to the normal lookup; a layer resolves to its copy under
		/// category, Layer group, layer; a Category component returns the category node itself;
		/// other components return their shared normal-tree node.
		/// </summary>
		public TemplateGraphNode GetCatNode(ICVAnalysisComponent comp, ICVCategory category)
		{
			if (category==null)
				return GetNode(comp);
			else if (comp==null)
				return GetCatNode(category);
			else if (comp.ComponentType == ecv_ComponentType.Layer)
			{
				foreach (TemplateGraphNode node2 in _BaseNode.CatChildNodes)
				{
					if (node2.Component == category)
					{
						foreach (TemplateGraphNode node in node2.CatChildNodes)
						{
							if (node.ComponentType == ecv_ComponentType.Layer)
							{
								foreach (TemplateGraphNode node3 in node.CatChildNodes)
								{
									if (node3.Component == comp)
										return node3;
								}
							}
						}
					}
				}
			}
			else if (comp.ComponentType == ecv_ComponentType.Category)
			{
				foreach (TemplateGraphNode node2 in _BaseNode.CatChildNodes)
				{
					if (node2.Component == category)
						return node2;
				}
			}
			else
				return GetNode(comp);

			return null;
		}

		/// <summary>
		/// Returns the type group (Layer, Assumption, Indicator, Alert or Chart) under the given
		/// category in the category tree, or null when that group was pruned or the category is
		/// absent.
		/// </summary>
		public TemplateGraphNode GetCatNode(ecv_ComponentType type, ICVCategory category)
		{
			foreach (TemplateGraphNode node2 in _BaseNode.CatChildNodes)
			{
				if (node2.Component == category)
				{
					foreach (TemplateGraphNode node in node2.CatChildNodes)
					{
						if (node.ComponentType == type)
							return node;
					}
				}
			}

			return null;
		}

		/// <summary>
		/// Normal gives a one-element list with the layer's normal-tree node; Category gives every
		/// category-tree copy of the layer, one per category in which it kept attributes.
		/// </summary>
		private ArrayList GetLayerNodes(ICVLayer layer, ecv_TemplateGraphTreeType tree)
		{
			ArrayList nodes=new ArrayList();

			if (tree == ecv_TemplateGraphTreeType.Normal)
				nodes.Add(GetNode(layer));
			else if (tree == ecv_TemplateGraphTreeType.Category)
			{
				foreach (TemplateGraphNode node2 in _BaseNode.CatChildNodes)
				{
					foreach (TemplateGraphNode node in node2.CatChildNodes)
					{
						if (node.ComponentType == ecv_ComponentType.Layer)
						{
							foreach (TemplateGraphNode node3 in node.CatChildNodes)
							{
								if (node3.Component == layer)
									nodes.Add(node3);
							}
						}
					}
				}
			}

			return nodes;
		}

		/// <summary>
		/// Marks only normal-tree nodes and raises an event for each; parents are not recalculated
		/// and category-tree layer copies keep their flags.
		/// </summary>
		public void SetAllCreate()
		{
			foreach (TemplateGraphNode node in _Nodes)
			{
				node.CreateFlag = ecv_TemplateItemCreateFlag.Create;
				OnNodeFlagSet(new TemplateNodeEventArgs(node));
			}
		}

		public void SetFlag(TemplateGraphNode node, ecv_TemplateItemCreateFlag flag, ecv_TemplateGraphTreeType tree)
		{
			ArrayList recalcNodes=new ArrayList();
			ArrayList descendentNodes=new ArrayList();
			ArrayList relatedNodes=new ArrayList();

			// set the node itself
			node.CreateFlag=flag;
			// DontCreate gathers everything that depends on the node, since those cannot be
			// created without it; Create or Partial gathers everything it depends on, which must
			// then be created.
			recalcNodes.Add(node);

			// set the independent nodes
			if (flag == ecv_TemplateItemCreateFlag.DontCreate)
				Intersect(relatedNodes, GetDependents(node, ecv_ComponentType.All));
			else
				Intersect(relatedNodes, GetPrecedents(node, ecv_ComponentType.All));

			// set the descendents
			if (flag != ecv_TemplateItemCreateFlag.Partial)
			{
				// Partial changes only the node itself and its related nodes; Create and
				// DontCreate are copied to the whole subtree of the chosen tree.
				descendentNodes=GetChildren(node, ecv_ComponentType.All, tree);
				foreach (TemplateGraphNode descendent in descendentNodes)
				{
					descendent.CreateFlag = flag;
					OnNodeFlagSet(new TemplateNodeEventArgs(descendent));

					// add parents to the recalculation list
					if (tree == ecv_TemplateGraphTreeType.Normal)
					{
						// Descendants are shared with the other tree, so their parent in that tree
						// is queued for recalculation; parents in the chosen tree are reached when
						// RecalcCreated climbs from the node.
						if (descendent.CatParent != null)
							if (!recalcNodes.Contains(descendent.CatParent))
								recalcNodes.Add(descendent.CatParent);
					}
					else if (tree==ecv_TemplateGraphTreeType.Category)
					{
						if (descendent.Parent != null)
							if (!recalcNodes.Contains(descendent.Parent))
								recalcNodes.Add(descendent.Parent);
					}
					
					// for categories, need to also process their layer children
					if (descendent.Component != null)
						if (descendent.ComponentType == ecv_ComponentType.Layer)
							SetLayerFlag(descendent, flag, tree);

					// need to process independent nodes of the descendents
					// descendents in normal tree will be processed by default
					// want to make sure the category tree attributes are processed, though
					if (flag == ecv_TemplateItemCreateFlag.DontCreate)
						Intersect(relatedNodes, GetDependents(descendent, ecv_ComponentType.All));
					else
						Intersect(relatedNodes, GetPrecedents(descendent, ecv_ComponentType.All));
				}
			}

			// process layers if this is a layer node
			if ((node.Component!=null)&&(node.ComponentType == ecv_ComponentType.Layer))
			{
				// for categories, components may appear multiple times in the category hierarchy
				// need to check whether components occur in any category, only change create flag for
				// layers and category lists when the component is not used in any category.
				// components that occur outside of the category tree are taken care of by the
				// descendents in the normal tree above.
				//
				// In the category tree, when hidding a layer or category, check to see if all categories
				// are hidden.  If so, hide the layer itself.  In addition hide the category component lists.
				if (flag == ecv_TemplateItemCreateFlag.DontCreate)
				{
					// In the Normal tree, hiding a layer hides every category-tree copy of it too.
					if (tree==ecv_TemplateGraphTreeType.Normal)
					{
						ArrayList catLayerNodes=GetLayerNodes((ICVLayer) node.Component, ecv_TemplateGraphTreeType.Category);
						foreach (TemplateGraphNode catLayerNode in catLayerNodes)
						{
							catLayerNode.CreateFlag = ecv_TemplateItemCreateFlag.DontCreate;
							OnNodeFlagSet(new TemplateNodeEventArgs(catLayerNode));
						}
					}
					else if (tree==ecv_TemplateGraphTreeType.Category)
					{
						// In the Category tree the normal layer node is hidden only when no
						// category copy is still to be created; this check runs after the node's
						// own flag was set, so it counts as hidden. Example: a layer in categories
						// A and B with B still shown stays visible when hidden from A.
						bool allCatsDontCreate=true;
						ArrayList catLayerNodes=GetLayerNodes((ICVLayer) node.Component, ecv_TemplateGraphTreeType.Category);
						foreach (TemplateGraphNode catLayerNode in catLayerNodes)
						{
							if (catLayerNode.ToBeCreated)
								allCatsDontCreate=false;
						}
						if (allCatsDontCreate)
						{
							catLayerNodes=GetLayerNodes((ICVLayer) node.Component, ecv_TemplateGraphTreeType.Normal);
							foreach (TemplateGraphNode catLayerNode in catLayerNodes)
							{
								catLayerNode.CreateFlag = ecv_TemplateItemCreateFlag.DontCreate;
								OnNodeFlagSet(new TemplateNodeEventArgs(catLayerNode));
							}
						}
					}
				}
			}

			// set independent nodes
			foreach (TemplateGraphNode relatedNode in relatedNodes)
			{
				// Partial maps to Create for related nodes, so hiding propagates as DontCreate and
				// everything else as Create.
				if (flag == ecv_TemplateItemCreateFlag.DontCreate)
					relatedNode.CreateFlag = ecv_TemplateItemCreateFlag.DontCreate;
				else
					relatedNode.CreateFlag = ecv_TemplateItemCreateFlag.Create;
				OnNodeFlagSet(new TemplateNodeEventArgs(relatedNode));

				// add independent nodes to the recalculation list
				if (!recalcNodes.Contains(relatedNode) && !descendentNodes.Contains(relatedNode))
					recalcNodes.Add(relatedNode);
			}

			// recalculate flags for any changes
			foreach (TemplateGraphNode recalcNode in recalcNodes)
			{
				// Each queued node recomputes its own flag from its children and then climbs both
				// parent chains, so shared ancestors may be recomputed several times.
				RecalcCreated(recalcNode);
			}

			// Raised last so listeners see the node's flag after recalculation may have changed
			// it.
			OnNodeFlagSet(new TemplateNodeEventArgs(node));
		}

		/// <summary>
		/// Counts children in both trees. Example: three children, two to be created, gives
		/// Partial; all three gives Create. Leaf nodes are left unchanged with no event.
		/// </summary>
		public void RecalcCreated(TemplateGraphNode node)
		{
			int childCount=0;
			int childNodes = 0;

			// recalculate create flags
			foreach (TemplateGraphNode childNode in node.ChildNodes)
			{
				childNodes++;
				if (childNode.ToBeCreated)
				{
					childCount++;
				}
			}

			foreach (TemplateGraphNode childNode in node.CatChildNodes)
			{
				childNodes++;
				if (childNode.ToBeCreated)
				{
					childCount++;
				}
			}

			if (childNodes > 0)
			{
				if (childCount==childNodes)
					node.CreateFlag=ecv_TemplateItemCreateFlag.Create;
				else if (childCount > 0)
					node.CreateFlag=ecv_TemplateItemCreateFlag.Partial;
				else if ((node.Component != null) && (node.ComponentType == ecv_ComponentType.Layer))
				{
					// A layer with no created children keeps DontCreate if it has it and otherwise
					// becomes Partial, so a layer can stay created with all its attributes hidden.
					if (node.CreateFlag != ecv_TemplateItemCreateFlag.DontCreate)
						node.CreateFlag = ecv_TemplateItemCreateFlag.Partial;
				}
				else
					node.CreateFlag=ecv_TemplateItemCreateFlag.DontCreate;

				OnNodeFlagSet(new TemplateNodeEventArgs(node));
			}


			// process the parent
			if (node.Parent != null)
				RecalcCreated(node.Parent);
			// Shared nodes have both a Parent and a CatParent, so both ancestor chains are
			// refreshed.
			if (node.CatParent != null)
				RecalcCreated(node.CatParent);
		}

		/// <summary>
		/// Records what a layer or attribute node is aligned to and marks it aligned. An empty
		/// string counts as no alignment.
		/// </summary>
		public void SetAlign(TemplateGraphNode node, object align)
		{
			TemplateGraphNode layerNode=null;
			ArrayList layerNodes=new ArrayList();

			if (align is string && (Convert.ToString(align)=="")) align = null;

			if (node.ComponentType == ecv_ComponentType.Layer)
			{
				// Whatever layer node is passed, whether a normal or category copy, the
				// normal-tree node and every category copy receive the same alignment.
				layerNode = GetNode(node.Component);
				layerNodes = GetLayerNodes((ICVLayer) node.Component, ecv_TemplateGraphTreeType.Category);

				layerNode.AlignObject = align;
				layerNode.IsAligned = true;

				foreach (TemplateGraphNode node1 in layerNodes)
				{
					node1.AlignObject = align;
					node1.IsAligned = true;
				}
                
				if (align == null)
				{
					// Clearing a layer's alignment marks each attribute aligned to an empty
					// string; otherwise fields are matched against the new target by name.
					foreach (TemplateGraphNode node1 in GetChildren(layerNode, ecv_ComponentType.Attribute))
					{
						node1.AlignObject = "";
						node1.IsAligned = true;
					}
				}
				else
					TryAlignFields(layerNode);
			}
			else
				layerNode = node;

			layerNode.AlignObject = align;
			layerNode.IsAligned = true;

			// Aligning a hidden node makes it visible: a layer becomes Partial so its attributes
			// keep their flags, and an attribute becomes Create together with its precedents.
			if (!layerNode.ToBeCreated)
			{
				if (layerNode.ComponentType == ecv_ComponentType.Layer)
					SetFlag(layerNode, ecv_TemplateItemCreateFlag.Partial, ecv_TemplateGraphTreeType.Normal);
				else if (layerNode.ComponentType == ecv_ComponentType.Attribute)
					SetFlag(layerNode, ecv_TemplateItemCreateFlag.Create, ecv_TemplateGraphTreeType.Normal);
					
			}

			// For an attribute the Parent is its category node under the layer; for a layer, each
			// category copy's CatParent is a Layer group, and RecalcAligned then climbs Parent
			// from there.
			RecalcAligned(layerNode.Parent);
			foreach (TemplateGraphNode node1 in layerNodes)
			{
				RecalcAligned(node1.CatParent);
			}
		}

		/// <summary>
		/// Only category nodes are recomputed: they are aligned when every attribute or layer child
		/// in both trees is aligned, and a category with no such child counts as aligned since 0
		/// &lt; 0 fails. Then climbs Parent only.
		/// </summary>
		public void RecalcAligned(TemplateGraphNode node)
		{
			int childCount=0;
			int alignedChildCount = 0;

			// only process categories
			if (node.ComponentType == ecv_ComponentType.Category)
			{
				foreach (TemplateGraphNode childNode in node.ChildNodes)
				{
					if ((childNode.ComponentType == ecv_ComponentType.Attribute)||(childNode.ComponentType == ecv_ComponentType.Layer))
					{
						childCount++;
						if (childNode.IsAligned)
							alignedChildCount++;
					}
				}
				foreach (TemplateGraphNode childNode in node.CatChildNodes)
				{
					if ((childNode.ComponentType == ecv_ComponentType.Attribute)||(childNode.ComponentType == ecv_ComponentType.Layer))
					{
						childCount++;
						if (childNode.IsAligned)
							alignedChildCount++;
					}
				}
				
				if (alignedChildCount < childCount)
				{
					// node is not aligned
					node.IsAligned = false;
				}
				else
				{
					node.IsAligned = true;
				}
			}

			// process the parent
			if (node.Parent != null)
				RecalcAligned(node.Parent);
		}

		/// <summary>
		/// Returns the nodes it flagged and raises an event for each. For DontCreate in the Normal
		/// tree that is every category copy of the layer plus node; in the Category tree it is the
		/// normal layer node plus node when no copy is still created, else node alone; other flags
		/// set node alone.
		/// </summary>
		private ArrayList SetLayerFlag(TemplateGraphNode node, ecv_TemplateItemCreateFlag flag, ecv_TemplateGraphTreeType tree)
		{
			ArrayList catLayerNodes=null;
			
			if (flag == ecv_TemplateItemCreateFlag.DontCreate)
			{
				if (tree==ecv_TemplateGraphTreeType.Normal)
					catLayerNodes = GetLayerNodes((ICVLayer) node.Component, ecv_TemplateGraphTreeType.Category);
				else if (tree == ecv_TemplateGraphTreeType.Category)
				{
					bool allCatsDontCreate=true;
					catLayerNodes = GetLayerNodes((ICVLayer) node.Component, ecv_TemplateGraphTreeType.Category);
					foreach (TemplateGraphNode catLayerNode in catLayerNodes)
					{
						if (catLayerNode.ToBeCreated)
							allCatsDontCreate=false;
					}
					if (allCatsDontCreate)
					{
						catLayerNodes = new ArrayList();
						catLayerNodes.Add(GetNode(node.Component));
					}
					else
					{
						catLayerNodes = new ArrayList();
					}
				}
                
				catLayerNodes.Add(node);
			}
			else
			{
				catLayerNodes = new ArrayList();
				catLayerNodes.Add(node);
			}

			foreach (TemplateGraphNode catLayerNode in catLayerNodes)
			{
				catLayerNode.CreateFlag = flag;
				OnNodeFlagSet(new TemplateNodeEventArgs(catLayerNode));
			}
			
			return catLayerNodes;
		}

		/// <summary>
		/// Walks the layer's normal-tree node through its category nodes to its attribute nodes and
		/// aligns each attribute to the matching field of the layer's AlignObject. When no field
		/// matches, SetAlign receives an empty string and records no alignment.
		/// </summary>
		public void TryAlignFields(TemplateGraphNode node)
		{
			ICVAttribute nodeAttr=null;
			string field=null;

			if ((node.ComponentType != ecv_ComponentType.Layer) ||
				(node.Component == null))
				return;

			node = GetNode(node.Component);
			foreach (TemplateGraphNode node2 in node.ChildNodes)
			{
				foreach (TemplateGraphNode node3 in node2.ChildNodes)
				{
					nodeAttr = (ICVAttribute) node3.Component;
					field = FindMatchingField(node.AlignObject, nodeAttr);
					SetAlign(node3, field);
				}
			}
		}
		
		/// <summary>
		/// Returns the Name of the first field with a compatible type whose name, field name or
		/// alias equals the attribute's name or field name, ignoring case through ToLower; "" when
		/// nothing matches or obj is neither a geodatabase table nor an ICVLayer. Example: an
		/// Integer attribute "Pop" matches a Double field "POP" and returns "POP".
		/// </summary>
		private string FindMatchingField(object obj, ICVAttribute attr)
		{
			IList datatypes = null;
			
			if (obj is ESRI.ArcGIS.Geodatabase.ITable)
			{
				ESRI.ArcGIS.Geodatabase.IField f=null;
				int idx=0;
				ESRI.ArcGIS.Geodatabase.ITable layer = (ESRI.ArcGIS.Geodatabase.ITable) obj;
				datatypes=GetMatchingESRIFieldTypes(attr.DataType);
						
				for (idx=0; idx < layer.Fields.FieldCount; idx++)
				{
					f = layer.Fields.get_Field(idx);

					if (datatypes.Contains(f.Type))
					{
						if ((f.Name.ToLower()==attr.Name.ToLower())||
							(f.Name.ToLower()==attr.FieldName.ToLower())||
							(f.AliasName.ToLower()==attr.Name.ToLower()))
						{
							return f.Name;
						}
					}
				}
			}
			else if (obj is ICVLayer)
			{
				// For another analysis layer the alias comparison is not made; only Name against
				// Name and FieldName against FieldName count.
				datatypes=GetMatchingCVFieldTypes(attr.DataType);

				foreach (ICVAttribute f in ((ICVLayer) obj).Attributes)
				{
					if (datatypes.Contains(f.DataType))
					{
						if ((f.Name.ToLower()==attr.Name.ToLower())||
							(f.FieldName.ToLower()==attr.FieldName.ToLower()))
						{
							return f.Name;
						}
					}
				}
			}
			
			return "";
		}

		/// <summary>
		/// String and the numeric types form one group that can match one another; Blob, Date and
		/// OID match only themselves; any other type, Geometry included, yields an empty list, so
		/// no field can match.
		/// </summary>
		private IList GetMatchingESRIFieldTypes(ecv_FieldType type)
		{
			ArrayList datatypes = new ArrayList();

			if ((type==ecv_FieldType.String)||
				(type==ecv_FieldType.Integer)||
				(type==ecv_FieldType.Double)||
				(type==ecv_FieldType.Single))
			{
				datatypes.Add(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble);
				datatypes.Add(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger);
				datatypes.Add(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle);
				datatypes.Add(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger);
				datatypes.Add(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString);
			}
			else if (type==ecv_FieldType.Blob)
			{
				datatypes.Add(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeBlob);
			}
			else if (type==ecv_FieldType.Date)
			{
				datatypes.Add(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDate);
			}
			else if (type==ecv_FieldType.OID)
			{
				datatypes.Add(ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID);
			}

			return datatypes;
		}

		/// <summary>
		/// Same grouping as the geodatabase version, expressed in the analysis's own field types.
		/// </summary>
		private IList GetMatchingCVFieldTypes(ecv_FieldType type)
		{
			ArrayList datatypes = new ArrayList();

			if ((type==ecv_FieldType.String)||
				(type==ecv_FieldType.Integer)||
				(type==ecv_FieldType.Double)||
				(type==ecv_FieldType.Single))
			{
				datatypes.Add(ecv_FieldType.String);
				datatypes.Add(ecv_FieldType.Integer);
				datatypes.Add(ecv_FieldType.Double);
				datatypes.Add(ecv_FieldType.Single);
			}
			else if (type==ecv_FieldType.Blob)
			{
				datatypes.Add(ecv_FieldType.Blob);
			}
			else if (type==ecv_FieldType.Date)
			{
				datatypes.Add(ecv_FieldType.Date);
			}
			else if (type==ecv_FieldType.OID)
			{
				datatypes.Add(ecv_FieldType.OID);
			}
			
			return datatypes;
		}

		/// <summary>
		/// Uses the category tree when the node has category children, else the normal tree, and
		/// gathers every layer node below it. Thresholds drop from 1.0 in steps of 0.1, and each
		/// pass tries only the template layers still unmatched.
		/// </summary>
		public void TryAlignLayers(TemplateGraphNode node)
		{
			ArrayList nodes=null;
			ICVLayer layer=null;
			ArrayList layers=new ArrayList();
			ArrayList usednodes = new ArrayList();
			double matchStrength = 0.0;
			
			if (node.CatChildNodes.Count > 0)
				nodes = GetChildren(node, ecv_ComponentType.Layer, ecv_TemplateGraphTreeType.Category);
			else if (node.ChildNodes.Count > 0)
				nodes = GetChildren(node, ecv_ComponentType.Layer, ecv_TemplateGraphTreeType.Normal);

			// repeatedly search for layers and first of all look for exact matches
			for (matchStrength=1.0; matchStrength >= 0; matchStrength-=.1)
			{
				foreach (TemplateGraphNode node2 in nodes)
				{
					if (usednodes.Contains(node2))
						continue;
					
					// The layers list holds analysis layers already claimed, so each analysis
					// layer is aligned to at most one template layer. Within a pass, earlier nodes
					// claim first.
					layer=FindMatchingLayer((ICVLayer) node2.Component, matchStrength, layers);
					if (layer != null)
					{
						layers.Add(layer);
						usednodes.Add(node2);

						SetAlign(node2, layer);
					}
				}
			}

		}

		/// <summary>
		/// Returns the unclaimed analysis layer with the highest score strictly above minStrength,
		/// keeping the first on ties, or null if none scores above it.
		/// </summary>
		private ICVLayer FindMatchingLayer(ICVLayer layer, double minStrength, IList usedLayers)
		{
			ICVLayer match=null;
			double strength=0;
			double max=0;

			//  what is the minimum match we are looking for
			max =minStrength;

			foreach (ICVLayer layer2 in _CurrentAnalysis.Layers)
			{
				if (usedLayers.Contains(layer2))
					continue;
				strength=GetMatchStrength(layer, layer2);
				if (strength > max)
				{
					match= layer2;
					max = strength;
				}
			}

			return match;
		}

		/// <summary>
		/// Zero unless the geometry types agree. Otherwise one point for an equal name, ignoring
		/// case, plus one per template attribute with a matching field, divided by attribute count
		/// plus one. Example: four attributes, same name, three matching fields gives (1+3)/5 =
		/// 0.8. The score stays between 0 and 1.
		/// </summary>
		private double GetMatchStrength(ICVLayer layer1, ICVLayer layer2)
		{
			double matchStrength = 0;

			if (layer1.GeometryType == layer2.GeometryType)
			{
				if (layer1.Name.ToLower()==layer2.Name.ToLower())
						matchStrength++;

				foreach (ICVAttribute field in layer1.Attributes)
				{
					if (FindMatchingField(layer2, field)!="")
						matchStrength++;
				}

				matchStrength = matchStrength / (Convert.ToDouble(layer1.Attributes.Count) + 1);
			}

			return matchStrength;
		}
		
		/// <summary>
		/// Appends to A each item of B that A does not yet hold, changing A in place and keeping
		/// first-seen order.
		/// </summary>
		private void Intersect(ArrayList A, ArrayList B)
		{
			foreach (object C in B)
			{
				if (!A.Contains(C))
					A.Add(C);
			}
		}

		/// <summary>
		/// Builds the normal tree: root, then type groups. Layers go layer, category, attribute;
		/// assumptions and indicators go category, component; alerts and charts sit directly under
		/// their group. Each node is registered in _Nodes.
		/// </summary>
		private void CreateGraph(bool bOnlyUsed)
		{
			ICVLayer layer=null;
			ICVAlert alert=null;
			ICVChart chart = null;
			ICVAnalysisComponent comp=null;
			TemplateGraphNode node1=null, node2=null, node3=null;

			_BaseNode = new TemplateGraphNode(ecv_ComponentType.All);
			
			node1 = NewNode(ecv_ComponentType.Layer, _BaseNode);

			System.Collections.ArrayList layerList = new ArrayList();
			foreach (ICVLayer layer2 in _Template.Layers)
			{
				layerList.Add(layer2.Name);
			}
			// Names are sorted so siblings appear alphabetically, and each component is then
			// fetched back by name through the collection's indexer.
			layerList.Sort();
			
			foreach (string s in layerList)
			{
				layer=_Template.Layers[s];

				if (bOnlyUsed && (!IsUsed(layer)))
					continue;

				// Layer nodes are kept even when every category node under them is pruned below;
				// only category nodes and empty type groups are removed.
				node2 = NewNode(layer, node1);

                foreach (ICVCategory category in _Template.Categories)
				{
					node3 = NewNode(category, node2);

					ArrayList attrList = new ArrayList();
					// Geometry attributes get no node; lookups and links for them go to the layer
					// instead.
					foreach (ICVAnalysisComponent comp2 in category.GetAttributes(layer))
					{
						// do not process themefields
						if (((ICVAttribute) comp2).DataType == ecv_FieldType.Geometry)
							continue;
						
						if (bOnlyUsed && (!IsUsed(comp2)))
							continue;	    

						attrList.Add(comp2.Name);

					}
					attrList.Sort();

					foreach (string s2 in attrList)
					{
						comp=layer.Attributes[s2];
                        NewNode(comp, node3);
					}
					
					// The pruned node is detached from its parent but stays in _Nodes.
					if (node3.ChildNodes.Count == 0)
					     node2.ChildNodes.Remove(node3);
				}
			}

			if (node1.ChildNodes.Count == 0)
				_BaseNode.ChildNodes.Remove(node1);

			// assumptions
			node1 = NewNode(ecv_ComponentType.Assumption, _BaseNode);
			// Assumptions and indicators are not filtered by bOnlyUsed.
			foreach (ICVCategory category in _Template.Categories)
			{
				node2 = NewNode(category, node1);

				layerList.Clear();
				foreach (ICVAnalysisComponent assump in category.GetAssumptions())
				{
					layerList.Add(assump.Name);
				}
				layerList.Sort();

				foreach (string s in layerList)
				{
					comp = _Template.Assumptions[s];
					NewNode(comp, node2);
				}
				if (node2.ChildNodes.Count == 0)
					node1.ChildNodes.Remove(node2);
			}

			if (node1.ChildNodes.Count == 0)
				_BaseNode.ChildNodes.Remove(node1);

			// indicators
			node1 = NewNode(ecv_ComponentType.Indicator, _BaseNode);
			foreach (ICVCategory category in _Template.Categories)
			{
				node2 = NewNode(category, node1);

				layerList.Clear();
				foreach (ICVAnalysisComponent indicator in category.GetIndicators())
				{
					layerList.Add(indicator.Name);
				}
				layerList.Sort();

				foreach (string s in layerList)
				{
					comp = _Template.Indicators[s];
					NewNode(comp, node2);
				}
				if (node2.ChildNodes.Count == 0)
					node1.ChildNodes.Remove(node2);
			}

			if (node1.ChildNodes.Count == 0)
				_BaseNode.ChildNodes.Remove(node1);

			// alerts
			node1 = NewNode(ecv_ComponentType.Alert, _BaseNode);
			{
				// Alerts and charts are listed once, sorted by name, with no category level in
				// this tree.
				layerList.Clear();
				foreach (ICVAlert alert2 in _Template.Alerts)
				{
					layerList.Add(alert2.Name);
				}
				layerList.Sort();
				
				foreach (string s in layerList)
				{
					alert = _Template.Alerts[s];
					NewNode(alert, node1);
				}
			}
			if (node1.ChildNodes.Count == 0)
				_BaseNode.ChildNodes.Remove(node1);

			// charts
			node1 = NewNode(ecv_ComponentType.Chart, _BaseNode);
			{
				layerList.Clear();
				foreach (ICVChart chart2 in _Template.Charts)
				{
					layerList.Add(chart2.Name);
				}
				layerList.Sort();

				foreach (string s in layerList)
				{
					chart = _Template.Charts[s];
					NewNode(chart, node1);
				}
			}
			if (node1.ChildNodes.Count == 0)
				_BaseNode.ChildNodes.Remove(node1);
		}

		/// <summary>
		/// Builds the category tree under the same root's CatChildNodes: category, type group, then
		/// layers and their attributes or the category's components. Depends on CreateGraph having
		/// filled _Nodes.
		/// </summary>
		private void CreateCatGraph(bool bOnlyUsed)
		{
			TemplateGraphNode node2=null, node3=null, node4 = null;

			if (_BaseNode == null)
				_BaseNode = new TemplateGraphNode(ecv_ComponentType.All);
						
			// for each category, add in the layers and their components
			foreach (ICVCategory cat in _Template.Categories)
			{
				node2 = NewCatNode(cat, _BaseNode);
				node3 = NewCatNode(ecv_ComponentType.Layer, node2);

                // Layers are not sorted or filtered by bOnlyUsed here; each gets a fresh node per
                // category and is pruned when it keeps no attributes.
                foreach (ICVLayer layer in _Template.Layers)
				{
					node4 = NewCatNode(layer, node3);
					
					foreach (ICVAnalysisComponent component in cat.GetAttributes(layer))
					{
						if (((ICVAttribute) component).DataType == ecv_FieldType.Geometry)
							continue;
						
						if (bOnlyUsed && (!IsUsed(component)))
							continue;
						
						NewCatNode(component, node4);
					}

					// Prunes empty layer copies and empty type groups, and finally a category that
					// holds nothing.
					if (node4.CatChildNodes.Count == 0)
						node3.CatChildNodes.Remove(node4);
				}

				if (node3.CatChildNodes.Count == 0)
					node2.CatChildNodes.Remove(node3);

				// assumptions
				node3 = NewCatNode(ecv_ComponentType.Assumption, node2);

				// Components are not sorted here; the category's own enumeration order is kept.
				foreach (ICVAnalysisComponent component in cat.GetAssumptions())
				{
					NewCatNode(component,node3);
				}
				if (node3.CatChildNodes.Count == 0)
					node2.CatChildNodes.Remove(node3);
				
				// indicators
				node3 = NewCatNode(ecv_ComponentType.Indicator, node2);

				foreach (ICVAnalysisComponent component in cat.GetIndicators())
                {
					NewCatNode(component, node3);
				}
				if (node3.CatChildNodes.Count == 0)
					node2.CatChildNodes.Remove(node3);

				// alerts
				node3 = NewCatNode(ecv_ComponentType.Alert, node2);
				
				foreach (ICVAnalysisComponent component in cat.GetAlerts())
                {
					NewCatNode(component, node3);
				}
				if (node3.CatChildNodes.Count == 0)
					node2.CatChildNodes.Remove(node3);

				// charts
				node3 = NewCatNode(ecv_ComponentType.Chart, node2);
				
				foreach (ICVAnalysisComponent component in cat.GetCharts())
				{
					NewCatNode(component, node3);
				}
				if (node3.CatChildNodes.Count == 0)
					node2.CatChildNodes.Remove(node3);

				if (node2.CatChildNodes.Count == 0)
					_BaseNode.CatChildNodes.Remove(node2);
            }
		}

		/// <summary>
		/// Adds graph edges from each normal-tree component node, skipping categories and nodes
		/// without a component. Edges run from a precedent to its dependent, and either side may
		/// add the same edge.
		/// </summary>
		private void CreateLinks()
		{
			TemplateGraphNode node2=null;
			ICVAttribute layerAttribute=null;

			foreach (TemplateGraphNode node1 in _Nodes)
			{
				// skip category nodes
				if (node1.ComponentType == ecv_ComponentType.Category)
					continue;
				if (node1.Component == null)
					continue;

				// layers need to come from attributes
				if (node1.ComponentType == ecv_ComponentType.Layer)
				{
					// Layers take their out-links from their geometry attributes' dependents,
					// since those attributes have no nodes of their own.
					foreach (ICVAttribute attr in ((ICVLayer) node1.Component).Attributes)
					{
						layerAttribute = attr;
						
						// only theme fields need to be checked
						if (attr.DataType!=ecv_FieldType.Geometry)
							continue;

						// iterate thru each dependent and make links
						foreach (ICVAnalysisComponent depComp in ((ICVAnalysisComponent) attr).Dependents.GetComponentList())
						{
							// Dependents outside the graph, such as unused components filtered out
							// by bOnlyUsed, give null and are not linked.
							node2 = GetNode(depComp);
							if (node2 != null)
								LinkNodes(node1, node2);
						}
					}
				}
				else
				{
					// all other nodes come from base objects to look at their dependents and precedents and add links
					// this is so much simpler than having each object selectively add links
					// here we guarantee that everything is linked together. lots of duplicates are possible
					// since there is no way objects can create only one kind of link

					// iterate thru each dependent and make links
					foreach (ICVAnalysisComponent dep in node1.Component.Dependents.GetComponentList())
					{
						node2 = GetNode(dep);
						if (node2 != null)
							LinkNodes(node1, node2);
					}
				}

				// iterate thru each precedent and make links
				foreach (ICVAnalysisComponent prec in node1.Component.Precedents.GetComponentList())
				{
					node2 = GetNode(prec);

					// currently the API does not link thematic fields, so perform work around here
					// may need to update the API with some code to trigger the needed linking
					if ((node2==null)&&(prec.ComponentType == ecv_ComponentType.Attribute))
					{
						// Geometry attribute precedents are not nodes, so the edge is drawn from
						// their layer's node instead.
						layerAttribute = (ICVAttribute) prec;
						if (layerAttribute.DataType == ecv_FieldType.Geometry)
						{
							// workaround - link the layer of the thematic field instead
							node2 = GetNode(layerAttribute.Layer);

						}
					}


					if (node2 != null)
						LinkNodes(node2, node1);
				}
			}
		}

		/// <summary>
		/// Creates a normal-tree node, registers it in _Nodes and attaches it under parent.
		/// </summary>
		private TemplateGraphNode NewNode(ICVAnalysisComponent component, TemplateGraphNode parent)
		{
			TemplateGraphNode node = new TemplateGraphNode(component);
			_Nodes.Add(node);
			
			node.Parent = parent;
			if (parent != null)
				parent.AddChildNode(node);

			return node;
		}

		private TemplateGraphNode NewNode(ecv_ComponentType type, TemplateGraphNode parent)
		{
			TemplateGraphNode node = new TemplateGraphNode(type);
			_Nodes.Add(node);

			node.Parent = parent;
			if (parent != null)
				parent.AddChildNode(node);

			return node;
		}
		
		/// <summary>
		/// Layers and categories get new nodes because they appear once per category; other
		/// components reuse their normal-tree node, which gains a CatParent and also enters
		/// _CatNodes.
		/// </summary>
		private TemplateGraphNode NewCatNode(ICVAnalysisComponent component, TemplateGraphNode parent)
		{
			TemplateGraphNode node=null;

			if ((component.ComponentType == ecv_ComponentType.Layer)||
				(component.ComponentType == ecv_ComponentType.Category))
			{
				node= new TemplateGraphNode(component);
			}
			else
			{
				node = GetNode(component);
			}
				
			_CatNodes.Add(node);

			node.CatParent = parent;
			if (parent != null)
				parent.AddCatChildNode(node);

			return node;
		}
		
		private TemplateGraphNode NewCatNode(ecv_ComponentType type, TemplateGraphNode parent)
		{
			TemplateGraphNode node = new TemplateGraphNode(type);
			_CatNodes.Add(node);

			node.CatParent = parent;
			if (parent != null)
				parent.AddCatChildNode(node);

			return node;
		}

		/// <summary>
		/// Records the edge on both ends so dependents walks and precedents walks see the same
		/// graph.
		/// </summary>
		private void LinkNodes(TemplateGraphNode fromNode, TemplateGraphNode toNode)
		{
			fromNode.AddOutLink(toNode);
			toNode.AddInLink(fromNode);
		}

		/// <summary>
		/// A layer counts as used when it has dynamic attributes, links or alerts; an attribute
		/// when it has a formula, links or alerts on it. Any other component type always counts as
		/// used.
		/// </summary>
		private bool IsUsed(ICVAnalysisComponent component)
		{
			ICVLayer layer=null;
			ICVAttribute attr=null;

		    if (component.ComponentType == ecv_ComponentType.Layer)
			{
				layer = (ICVLayer) component;
				if ((layer.GetDynamicAttributes().Count > 0)||
					(layer.GetLinked(ecv_LinkType.All).Count > 0) ||
					(layer.GetAlerts(false).Count>0))
					return true;

				return false;
			}
			else if (component.ComponentType == ecv_ComponentType.Attribute)
			{
				attr = (ICVAttribute) component;
				if ((attr.HasFormula)||(attr.GetLinked(ecv_LinkType.All, (ICollection) null).Count>0)||
					(attr.Analysis.Alerts.GetAlerts(attr).Count>0))
					return true;
				
				return false;
			}

			return true;
		}
	}
}

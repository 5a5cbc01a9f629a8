/*
 * Models a tree of named nodes, each owning a child list, with depth-first lookup by name and leaf
 * collection. Both searches cover only descendants, never the node they are called on.
 */
using System.Collections.Generic;

namespace Renroria.Web.ObjectRepositoryReport
{
    class TreeNode
    {
        string name;
        /// <summary>
        /// Returned live by ListOfNodes, so callers can edit children without going through
        /// AddNode.
        /// </summary>
        List<TreeNode> nodeList = new List<TreeNode>();

        public TreeNode(string name)
        {
            this.name = name;
        }

        public string Name
        {
            get
            {
                return name;
            }
        }

        public List<TreeNode> ListOfNodes
        {
            get
            {
                return nodeList;
            }
        }

        public void AddNode(TreeNode node)
        {
            nodeList.Add(node);
        }

        /// <summary>
        /// Pre-order: each child is tested before its subtree, so the first match wins and later
        /// duplicates are unreachable; returns null when none match.
        /// </summary>
        public TreeNode FindNode(string name)
        {
            foreach (TreeNode node in nodeList)
            {
                if (node.name == name)
                {
                    return node;
                }

                TreeNode tn = node.FindNode(name);

                if (tn != null)
                {
                    return tn;
                }
            }

            return null;
        }

        public List<TreeNode> GetTerminalNodes()
        {
            List<TreeNode> terminalNodes = new List<TreeNode>();

            foreach (TreeNode node in nodeList)
            {
                // Leaves are added here; recursing into one returns an empty list, so none appear
                // twice.
                if (node.nodeList.Count == 0)
                {
                    terminalNodes.Add(node);
                }
                terminalNodes.AddRange(node.GetTerminalNodes());
            }

            return terminalNodes;
        }


    }
}

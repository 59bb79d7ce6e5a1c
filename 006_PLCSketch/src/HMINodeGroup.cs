/*
 * Represents a group in a tree of HMI nodes, holding an ordered list of children and an info
 * string. AddNode and InsertNode set each child's Parent back to the group. The navigation methods
 * walk the list by index to find the previous, next, first or last exportable child, wrapping
 * round at either end. Recursive helpers rewrite or check the Code of every HMIBaseNode below the
 * group, and Clone makes a deep copy through a binary round trip, then rebuilds the Parent links.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class HMINodeGroup : HMINode
    {
        public HMINodeGroup()
        {
            NodeType = NodeTypes.GROUP;
            Nodes = new ArrayList(1);
            Remark = "";
            Info = "";
        }
        [BinSerializable(100)]
        public ArrayList Nodes;
        [BinSerializable(101)]
        public string Info;

        /// <summary>
        /// Shares storage with SamplingTime; the getter reports 0 for 0 or anything above 99, so 5
        /// gives 5 and 150 gives 0, while the setter stores any value unchecked.
        /// </summary>
        public int DefaultChannelForGroup
        {
            get
            {
                if (SamplingTime == 0 || SamplingTime > 99)
                {
                    return 0;
                }
                else
                    return SamplingTime;
            }
            set { SamplingTime = value; }
        }

        /// <summary>
        /// Searches direct children only and returns the first whose Name matches exactly, or null.
        /// </summary>
        public HMINode GetSubNode(string Name)
        {
            foreach (HMINode curNode in Nodes)
            {
                if (curNode.Name == Name)
                    return curNode;
            }
            return null;
        }

        /// <summary>
        /// Counts direct children whose Export flag is set, without looking into nested groups.
        /// </summary>
        public int ExportChilds()
        {
            int i = 0;
            foreach (object child in Nodes)
                if (((HMINode)child).Export)
                    i++;
            return i;
        }

        /// <summary>
        /// Scans backward from k-1 for the nearest child that IsExportable; if none comes before k
        /// it wraps to GetLastNode, so with exportable children at 1 and 3 and k=1 the result is
        /// the child at 3.
        /// </summary>
        public HMINode GetPreviousNode(int k)
        {
            bool FOUND = false;
            HMINode prevnode = (HMINode)Nodes[k];
            for (int z = k - 1; z >= 0; z--)
            {
                prevnode = (HMINode)Nodes[z];
                if (prevnode.IsExportable())
                {
                    FOUND = true;
                    prevnode = (HMINode)Nodes[z];
                    break;
                }
            }
            if (!FOUND)
                return GetLastNode();
            return prevnode;
        }
        /// <summary>
        /// True only when child k has Export set and no later child does; this tests the Export
        /// flag, not IsExportable.
        /// </summary>
        public bool IsLast(int k)
        {
            if (((HMINode)Nodes[k]).Export)
            {
                if (k >= Nodes.Count - 1) return true;

                bool FOUND = false;
                for (int z = k + 1; z < Nodes.Count; z++)
                {
                    if (((HMINode)Nodes[z]).Export)
                    {
                        FOUND = true;
                        break;
                    }
                }
                return !FOUND;
            }
            return false;
        }
        /// <summary>
        /// Mirror of IsLast: true only when child k has Export set and no earlier child does.
        /// </summary>
        public bool IsFirst(int k)
        {
            if (((HMINode)Nodes[k]).Export)
            {
                if (k == 0) return true;

                bool FOUND = false;
                for (int z = 0; z < k; z++)
                {
                    if (((HMINode)Nodes[z]).Export)
                    {
                        FOUND = true;
                        break;
                    }
                }
                return !FOUND;
            }
            return false;
        }
        /// <summary>
        /// Forward counterpart of GetPreviousNode: returns the nearest exportable child after k,
        /// and wraps to GetFirstNode when none follows.
        /// </summary>
        public HMINode GetNextNode(int k)
        {
            bool FOUND = false;
            HMINode prevnode = (HMINode)Nodes[k];
            for (int z = k + 1; z < Nodes.Count; z++)
            {
                prevnode = (HMINode)Nodes[z];
                if (prevnode.IsExportable())
                {
                    FOUND = true;
                    prevnode = (HMINode)Nodes[z];
                    break;
                }
            }
            if (!FOUND)
                return GetFirstNode();
            return prevnode;
        }
        /// <summary>
        /// Returns the lowest-index exportable child or null; the list must not be empty, because
        /// index 0 is read before the loop.
        /// </summary>
        public HMINode GetFirstNode()
        {
            bool FOUND = false;
            HMINode firstnode = (HMINode)Nodes[0];
            for (int z = 0; z < Nodes.Count; z++)
            {
                firstnode = (HMINode)Nodes[z];
                if (firstnode.IsExportable())
                {
                    FOUND = true;
                    firstnode = (HMINode)Nodes[z];
                    break;
                }
            }
            if (FOUND)
                return firstnode;
            return null;
        }

        /// <summary>
        /// A group counts as exportable whenever its own Export flag is set, whatever its children
        /// hold.
        /// </summary>
        public override bool IsExportable()
        {
            if (!Export)
                return false;
            foreach (object child in Nodes)
            {
                if (((HMINode)child).Export)
                    return true;
            }
            return true;
        }
        /// <summary>
        /// Returns the highest-index exportable child or null, and it too needs a non-empty list.
        /// </summary>
        public HMINode GetLastNode()
        {
            bool FOUND = false;
            HMINode firstnode = (HMINode)Nodes[Nodes.Count - 1];
            for (int z = Nodes.Count - 1; z >= 0; z--)
            {
                firstnode = (HMINode)Nodes[z];
                if (firstnode.IsExportable())
                {
                    FOUND = true;
                    firstnode = (HMINode)Nodes[z];
                    break;
                }
            }
            if (FOUND)
                return firstnode;
            return null;
        }

        /// <summary>
        /// Matches direct children by HMIID_SubCode applied to each child's HMIID, returning the
        /// first hit or null.
        /// </summary>
        public HMINode GetSubNode(int subid)
        {
            foreach (HMINode curNode in Nodes)
            {
                if (HMINode.HMIID_SubCode(curNode.HMIID) == subid)
                    return curNode;
            }
            return null;
        }

        public HMINodeGroup(string name)
        {
            NodeType = NodeTypes.GROUP;
            Name = name;
            Nodes = new ArrayList(1);
            Info = "";
        }
        /// <summary>
        /// Appends the node and sets its Parent to this group; InsertNode does the same at a given
        /// position.
        /// </summary>
        public void AddNode(HMINode node)
        {
            Nodes.Add(node);
            node.Parent = this;
        }

        public void InsertNode(HMINode node, int index)
        {
            Nodes.Insert(index, node);
            node.Parent = this;
        }

        public void Remove(HMINode node)
        {
            Nodes.Remove(node);
        }


        public override object Clone()
        {
            System.IO.MemoryStream stream = new System.IO.MemoryStream();
            LorleLor.Serialization.BinarySerializer sz = new LorleLor.Serialization.BinarySerializer();
            sz.Serialize(stream, this);
            // Rewinding to position 0 lets Deserialize read the bytes just written;
            // CompleteDeserializeRecursive then rebuilds the Parent links inside the copy.
            stream.Position = 0;
            HMINodeGroup item = (HMINodeGroup)sz.Deserialize(stream);
            CompleteDeserializeRecursive(item);
            stream.Close();
            return item;
        }

        /// <summary>
        /// Walks the copied tree depth first and points each child's Parent at the group that holds
        /// it.
        /// </summary>
        private void CompleteDeserializeRecursive(HMINodeGroup node)
        {
            foreach (HMINode subnode in node.Nodes)
            {
                subnode.Parent = node;
                if (subnode is HMINodeGroup)
                {
                    CompleteDeserializeRecursive(subnode as HMINodeGroup);
                }
            }
        }
        /// <summary>
        /// Usato per sostituire il codice di un nodo usato come vista HMI
        /// </summary>
        public void ChangeNodeCode(int oldcode, int newcode)
        {
            // Recurses into nested groups, so every HMIBaseNode at any depth whose Code equals
            // oldcode gets newcode; other node types are left alone.
            foreach (HMINode node in Nodes)
            {
                if (node is HMINodeGroup)
                    (node as HMINodeGroup).ChangeNodeCode(oldcode, newcode);
                else if (node is HMIBaseNode)
                {
                    HMIBaseNode hmibasenode = node as HMIBaseNode;
                    if (hmibasenode.Code == oldcode)
                    {
                        hmibasenode.Code = newcode;
                    }
                }
            }
        }

        /// <summary>
        /// One list is shared through the whole recursion: the first HMIBaseNode code seen is
        /// recorded, and any later node with a different code makes the result false. Codes 7 and 7
        /// give true with the list [7]; codes 7 then 8 give false.
        /// </summary>
        internal bool CheckIfOneCode(ref List<int> codes)
        {
            bool res = true;
            foreach (HMINode node in Nodes)
            {
                if (node is HMINodeGroup)
                    res = (node as HMINodeGroup).CheckIfOneCode(ref codes);

                if (!res)
                    return false;
                if (node is HMIBaseNode)
                {
                    HMIBaseNode hmibasenode = node as HMIBaseNode;
                    if (!codes.Contains(hmibasenode.Code) && codes.Count == 0)
                    {
                        codes.Add(hmibasenode.Code);
                    }
                    else if (!(codes.Contains(hmibasenode.Code) && codes.Count == 1))
                    {
                        return false;
                    }
                }
            }
            return res;
        }

        /// <summary>
        /// Rewrites the code only when the tree uses exactly one; a tree with no HMIBaseNode leaves
        /// the list empty and returns false.
        /// </summary>
        internal bool ChangeNodeCodeIfOne(int newcode)
        {
            List<int> codes = new List<int>();
            if (CheckIfOneCode(ref codes))
            {
                if (codes.Count == 1)
                {
                    ChangeNodeCode(codes[0], newcode);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// The argument must be an HMINodeGroup, or the cast throws after the base fields have
        /// already been copied.
        /// </summary>
        public override void Syncro(HMINode node)
        {
            base.Syncro(node);
            this.Info = ((HMINodeGroup)node).Info;
        }
    }
}

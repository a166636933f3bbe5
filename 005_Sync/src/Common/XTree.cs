/*
 * Walks trees of any node type with an explicit stack instead of recursion; callers supply
 * delegates that list a node's children and handle visits. Each stack entry keeps the node, its
 * parent, and whether its children have already been pushed; the root's parent is default(T).
 * ProcessNode, Traverse with begin and end, and WalkTree finish every descendant before a node's
 * closing call. Traverse with EnumNode instead visits a node before its children. Children are
 * pushed in listed order and popped last-first, so siblings run in reverse order.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Sync.Common
{
	public static class XTree
	{
		public delegate IEnumerable<T> EnumNode<T>(T parent);
		public delegate bool ProcNode<T>(T parent, T child);

		/// <summary>
		/// proc runs once per node, after all its descendants, and the result is true if any call
		/// returned true. Writing proc(...) || ret keeps proc running even once ret is true. The
		/// child list is enumerated twice, by Count and by foreach, so it must give the same items
		/// each time.
		/// </summary>
		public static bool ProcessNode<T>(T root, EnumNode<T> list, ProcNode<T> proc)
		{
			bool ret = false;
			Stack<WalkNodeItem<T>> stack = new Stack<WalkNodeItem<T>>();
			WalkNodeItem<T> node = new WalkNodeItem<T>()
			{
				Parent = default(T),
				Value = root,
				Walked = false
			};

			stack.Push(node);
			while(stack.Count > 0)
			{
				// Peek, not Pop: the node stays beneath its children and is met again, with Walked
				// set, once they are done.
				WalkNodeItem<T> current = stack.Peek();
				if (current.Walked)
				{
					ret = proc(current.Parent, current.Value) || ret;
					stack.Pop();
				}
				else
				{
					IEnumerable<T> items = list(current.Value);

					if(items.Count() == 0)
					{
						ret = proc(current.Parent, current.Value) || ret;
						stack.Pop();
					}
					else
					{
						foreach (T value in items)
						{
							stack.Push(new WalkNodeItem<T>()
							{
								Parent = current.Value,
								Value = value,
								Walked = false
							});
						}
						current.Walked = true;
					}
				}
			}
			return ret;
		}

		/// <summary>
		/// A class, not a struct, so setting Walked on the peeked entry changes the entry on the
		/// stack.
		/// </summary>
		private class WalkNodeItem<T>
		{
			public T Value;
			public T Parent;
			public bool Walked;
		}

		public delegate IEnumerable<T> TraversalBegin<T>(T parent, T child);
		public delegate bool TraversalEnd<T>(T parent, T child);

		/// <summary>
		/// end runs after a node's descendants, and the return value counts how many end calls
		/// returned true. A node whose begin returns no children is marked walked and ended on the
		/// next pass.
		/// </summary>
		public static long Traverse<T>(T root, TraversalBegin<T> begin, TraversalEnd<T> end)
		{
			Stack<WalkNodeItem<T>> stack = new Stack<WalkNodeItem<T>>();
			WalkNodeItem<T> node = new WalkNodeItem<T>()
			{
				Parent = default(T),
				Value = root,
				Walked = false
			};

			stack.Push(node);
			long count = 0;
			while (stack.Count > 0)
			{
				WalkNodeItem<T> current = stack.Peek();
				if (current.Walked)
				{
					if (end(current.Parent, current.Value))
						count++;
					stack.Pop();
				}
				else
				{
					IEnumerable<T> items = begin(current.Parent, current.Value);
					
					foreach (T value in items)
					{
						stack.Push(new WalkNodeItem<T>()
						{
							Parent = current.Value,
							Value = value,
							Walked = false
						});
					}
					current.Walked = true;
				}
			}
			return count;
		}

		/// <summary>
		/// For root A with children B and C, the order is A, C, B. The first proc returning false
		/// stops the walk and returns false.
		/// </summary>
		public static bool Traverse<T>(T root, EnumNode<T> enumNode, ProcNode<T> proc)
		{
			Stack<WalkNodeItem<T>> stack = new Stack<WalkNodeItem<T>>();
			WalkNodeItem<T> node = new WalkNodeItem<T>()
			{
				Parent = default(T),
				Value = root,
				Walked = false
			};

			stack.Push(node);
			while (stack.Count > 0)
			{
				WalkNodeItem<T> item = stack.Pop();
				if(!proc(item.Parent, item.Value))
				{
					return false;
				}

				IEnumerable<T> nodes = enumNode(item.Value);
				
				foreach (T value in nodes)
				{
					stack.Push(new WalkNodeItem<T>()
					{
						Parent = item.Value,
						Value = value,
						Walked = false
					});
				}
			}

			return true;
		}

		public delegate bool WalkNode<T>(T parent, T child, bool isBegin);

		/// <summary>
		/// walk with true opens a node; returning false there skips its subtree and its closing
		/// call. Otherwise walk with false runs after the node's children, and its result is
		/// ignored.
		/// </summary>
		public static void WalkTree<T>(T root, EnumNode<T> list, WalkNode<T> walk)
		{
			Stack<WalkNodeItem<T>> stack = new Stack<WalkNodeItem<T>>();
			WalkNodeItem<T> node = new WalkNodeItem<T>()
			{
				Parent = default(T),
				Value = root,
				Walked = false
			};

			stack.Push(node);
			while (stack.Count > 0)
			{
				WalkNodeItem<T> current = stack.Peek();
				if (current.Walked)
				{
					walk(current.Parent, current.Value, false);
					stack.Pop();
				}
				else if (!walk(current.Parent, current.Value, true))
				{
					stack.Pop();
				}
				else
				{
					IEnumerable<T> items = list(current.Value);

					if (items.Count() == 0)
					{
						walk(current.Parent, current.Value, false);
						stack.Pop();
					}
					else
					{
						foreach (T value in items)
						{
							stack.Push(new WalkNodeItem<T>()
							{
								Parent = current.Value,
								Value = value,
								Walked = false
							});
						}
						current.Walked = true;
					}
				}
			}
		}

		/// <summary>
		/// Empty segments are passed on as "", so "/a" asks for "" and then "a"; a trailing '/'
		/// adds no segment. An empty path returns root, and a null child ends the lookup with null.
		/// </summary>
		public static T GetNode<T>(T root, string path, Func<T, string, T> getChild)
		{
			char sep = '/';
			T current = root;
			int pos = 0;
			while (pos < path.Length)
			{
				int index = path.IndexOf(sep, pos);
				if (index < 0)
					index = path.Length;
				string name = path.Substring(pos, index - pos);
				current = getChild(current, name);
				if (current == null) return current;
				pos = index + 1;
			}
			return current;
		}

		/// <summary>
		/// Splits the path exactly as GetNode does; only the delegate differs.
		/// </summary>
		public static T MakePath<T>(T root, string path, Func<T, string, T> getOrAdd)
		{
			char sep = '/';
			T current = root;
			int pos = 0;
			while (pos < path.Length)
			{
				int index = path.IndexOf(sep, pos);
				if (index < 0)
					index = path.Length;
				string name = path.Substring(pos, index - pos);
				current = getOrAdd(current, name);
				if (current == null) return current;
				pos = index + 1;
			}
			return current;
		}
	}
}

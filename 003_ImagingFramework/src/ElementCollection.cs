using System;
using System.Collections;

namespace Imaging.Framework
{
	/// <summary>
	/// The ordered children of a container element. Adding a child makes the owner its parent and
	/// requests a new layout; removing it detaches it again. Null entries are kept as placeholders
	/// (Element.Clone copies null children).
	/// </summary>
	internal class ElementCollection : IEnumerable
	{
		private readonly Element _owner;
		private readonly ArrayList _items = new ArrayList();

		public ElementCollection(Element owner)
		{
			_owner = owner;
		}

		public Element Owner
		{
			get { return _owner; }
		}

		public int Count
		{
			get { return _items.Count; }
		}

		public Element this[int index]
		{
			get { return (Element)_items[index]; }
		}

		public Element GetElement(int index)
		{
			return (Element)_items[index];
		}

		public int Add(Element element)
		{
			this.Insert(_items.Count, element);
			return _items.Count - 1;
		}

		public void Insert(int index, Element element)
		{
			if (element != null)
				element.SetParentElement(_owner);
			_items.Insert(index, element);
			this.OnChanged();
		}

		public void Remove(Element element)
		{
			int index = _items.IndexOf(element);
			if (index >= 0)
				this.RemoveAt(index);
		}

		public void RemoveAt(int index)
		{
			Element element = (Element)_items[index];
			_items.RemoveAt(index);
			if (element != null)
				element.SetParentElement(null);
			this.OnChanged();
		}

		public void Clear()
		{
			foreach (Element element in _items)
				if (element != null)
					element.SetParentElement(null);
			_items.Clear();
			this.OnChanged();
		}

		public int IndexOf(Element element)
		{
			return _items.IndexOf(element);
		}

		public bool Contains(Element element)
		{
			return _items.Contains(element);
		}

		/// <summary>Moves count children from index on by (dx, dy).</summary>
		public void Move(int dx, int dy, int index, int count)
		{
			for (int i = index; i < index + count; i++)
				if (_items[i] != null)
					((Element)_items[i]).Offset(dx, dy);
		}

		/// <summary>Moves every child by (dx, dy).</summary>
		public void OffsetAll(int dx, int dy)
		{
			this.Move(dx, dy, 0, _items.Count);
		}

		public IEnumerator GetEnumerator()
		{
			return _items.GetEnumerator();
		}

		private void OnChanged()
		{
			if (_owner != null)
				_owner.RequestLayout();
		}
	}
}

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Xml;

namespace Imaging.Framework
{
	/// <summary>
	/// A collection of TextStyle objects that can serialize themselves to and from XML.
	/// </summary>
	internal class Theme : KeyedCollection<string, TextStyle>
	{
		// we load and use all of the public properties on the TextStyle class that are marked for code serialization ('designable')
		private static PropertyInfo[] _styleProperties;
		private static readonly object[] _emptyArr = new object[] { };

		private string _name = string.Empty;
		private List<Image> _images = new List<Image>(); //images that are serialized will be stored here (so we can look them up if we serialize a TextStyle object more than once)

		/// <summary>
		/// Initializes a new instance of class <see cref="Theme"/>.
		/// </summary>
		/// <param name="name">Name of the collection.</param>
		public Theme(string name)
		{
			_name = name;
		}

		/// <summary>
		/// Initializes a new instance of class <see cref="Theme"/>.
		/// </summary>
		public Theme()
			: this(string.Empty)
		{
		}

		/// <summary>
		/// Gets or sets the name of the theme.
		/// </summary>
		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		/// <summary>
		/// Saves a set of Style collections to the specified path.
		/// </summary>
		/// <param name="styles">A set of <see cref="Theme"/> objects to serialize.</param>
		/// <param name="path">The full path (and filename) to save to.</param>
		public static void SaveThemes(Theme[] styles, string path)
		{
			// create an xml writer, and have the object persist to xml:
			using (XmlTextWriter writer = new XmlTextWriter(path, System.Text.Encoding.UTF8))
			{
				writer.Formatting = Formatting.Indented; // for example

				writer.WriteStartElement("Theme");

				foreach (Theme styleCollection in styles)
				{
					styleCollection.WriteTheme(writer);
				}

				writer.WriteEndElement(); // Theme
			}
		}

		/// <summary>
		/// Loads a set of Style collections from the specified path.
		/// </summary>
		/// <param name="path">The full path (and filename) to load from.</param>
		/// <returns>An array of style objects (hopefully loaded from the specified path).</returns>
		public static Theme[] LoadThemes(string path)
		{
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.Load(path);

			XmlNodeList nodes = doc.DocumentElement.SelectNodes("Theme");

			List<Theme> l = new List<Theme>();

			foreach (XmlNode xNode in nodes)
			{
				Theme theme = new Theme();
				theme.ReadTheme(new XmlNodeReader(xNode));
				l.Add(theme);
			}

			return l.ToArray();
		}

		/// <summary>
		/// Writes this Theme to its XML representation.
		/// </summary>
		/// <param name="writer">The xml writer to write to.</param>
		public virtual void WriteTheme(XmlWriter writer)
		{
			writer.WriteStartElement("Theme");

			if (!string.IsNullOrEmpty(Name))
			{
				writer.WriteAttributeString("name", Name);
			}

			if (!string.IsNullOrEmpty(ComponentType))
			{
				// write out the component type only when the class implements it:
				writer.WriteAttributeString("componentType", ComponentType);
			}

			_images.Clear();

			// write out the Styles:
			if (this.Count > 0)
			{
				writer.WriteStartElement("Styles");

				foreach (TextStyle style in this)
				{
					writer.WriteStartElement("Style");

					writer.WriteAttributeString("name", style.Text);

					WriteStyle(writer, style, _images, null);

					writer.WriteEndElement(); // Style
				}

				writer.WriteEndElement(); // Styles
			}

			// write property-specific stuff, if applicable (derived classes should implement this:)
			WriteCustomContent(writer);

			// end theme:
			writer.WriteEndElement(); // Theme

			_images.Clear();
		}
		/// <summary>
		/// Reads this Theme from its XML representation.
		/// </summary>
		/// <param name="reader">The xml reader to read from.</param>
		public virtual void ReadTheme(XmlReader reader)
		{
			XmlDocument doc = new XmlDocument();
			XmlNode rootNode = doc.ReadNode(reader);
			if (rootNode == null || rootNode.Name != "Theme")
			{
				throw new System.IO.IOException("Cannot find Theme node.");
			}

			this.Clear();
			this.Name = string.Empty;

			XmlAttribute attr = rootNode.Attributes["name"];
			if (attr != null)
			{
				this.Name = attr.Value;
			}

			attr = rootNode.Attributes["componentType"];
			if (attr != null && attr.Value != this.ComponentType && !string.IsNullOrEmpty(this.ComponentType))
			{
				string status = string.Format("Component type mismatch: persisted info is for '{0}' and this theme is for '{1}'.", attr.Value, this.ComponentType);
				throw new System.IO.IOException(status);
			}

			_images.Clear();


			// Read the Styles collection:
			XmlNodeList dsNodes = rootNode.SelectNodes("Styles/Style");

			foreach (XmlNode dsNode in dsNodes)
			{
				this.Add(ReadStyle(dsNode, _images, null));
			}

			// Read any specific properties:
			ReadCustomContent(rootNode);

			_images.Clear();
		}

		/// <summary>
		/// Serializes this object to xml at the specified location.
		/// </summary>
		/// <param name="path">A file path to write the xml to.</param>
		public void SaveToFile(string path)
		{
			// create an xml writer, and have the object persist to xml:
			using (XmlTextWriter writer = new XmlTextWriter(path, System.Text.Encoding.UTF8))
			{
				writer.Formatting = Formatting.Indented; // for example
				this.WriteTheme(writer);
			}
		}

		/// <summary>
		/// Serializes this object to xml in the specified stream.
		/// </summary>
		/// <param name="s">A stream to write the xml to.</param>
		public void SaveToStream(Stream s)
		{
			// create an xml writer, and have the object persist to xml:
			using (XmlTextWriter writer = new XmlTextWriter(s, System.Text.Encoding.UTF8))
			{
				writer.Formatting = Formatting.Indented; // for example
				this.WriteTheme(writer);
			}
		}

		/// <summary>
		/// Deserializes this object from the xml at the specified location.
		/// </summary>
		/// <param name="path">A file path to read the xml from.</param>
		public void LoadFromFile(string path)
		{
			// create an xml reader, and have the object read from xml:
			using (XmlTextReader reader = new XmlTextReader(path))
			{
				reader.XmlResolver = null;
				this.ReadTheme(reader);
			}
		}

		/// <summary>
		/// Deserializes this object from the xml in the specified stream.
		/// </summary>
		/// <param name="s">A stream to read the xml from.</param>
		public void LoadFromStream(Stream s)
		{
			// create an xml reader, and have the object read from xml:
			using (XmlTextReader reader = new XmlTextReader(s))
			{
				reader.XmlResolver = null;
				this.ReadTheme(reader);
			}
		}

		/// <summary>
		/// Deserializes this object from the element in the passed XmlNode.
		/// </summary>
		/// <param name="node">The node to read the xml from.</param>
		public void LoadFromNode(XmlNode node)
		{
			// create an xml reader, and have the object read from xml:
			using (XmlReader reader = new XmlNodeReader(node))
			{
				this.ReadTheme(reader);
			}
		}

		/// <summary>
		/// Deserializes this object from the xml contained in the passed string.
		/// </summary>
		/// <param name="xml">A string containing xml.</param>
		public void LoadFromString(string xml)
		{
			using (TextReader stringReader = new StringReader(xml))
			{
				using (XmlTextReader reader = new XmlTextReader(stringReader))
				{
					reader.XmlResolver = null;
					this.ReadTheme(reader);
				}
			}
		}

		/// <summary>
		/// Gets the type of the component
		/// </summary>
		protected virtual string ComponentType
		{
			get { return string.Empty; }
		}

		/// <summary>
		/// Called when writing xml is complete, and you want to write other properties
		/// </summary>
		/// <param name="writer">The xml writer to write to.</param>
		protected virtual void WriteCustomContent(XmlWriter writer)
		{
		}
		/// <summary>
		/// Called when reading the styles is complete, and we want to read other properties from the root node
		/// </summary>
		/// <param name="rootNode">The root node of the theme.</param>
		protected virtual void ReadCustomContent(XmlNode rootNode)
		{
		}

		/// <summary>
		/// A helper function when writing XML for a single image.
		/// </summary>
		/// <param name="writer">The XmlWriter writer to write this object to.</param>
		/// <param name="name">The name of the element for which to write the XML.</param>
		/// <param name="image">The image object that is being written.</param>
		protected virtual void WriteImageElement(XmlWriter writer, string name, Image image)
		{
			int imageIndex = _images.IndexOf(image);
			if (imageIndex > -1)
			{
				// if we've already serialized this image, just link to it once:

				writer.WriteStartElement(name);

				writer.WriteAttributeString("index", imageIndex.ToString());

				writer.WriteEndElement();
			}
			else
			{
				_images.Add(image);

				writer.WriteStartElement(name);

				WriteBinaryValue(writer, image);

				writer.WriteEndElement();
			}
		}

		/// <summary>
		/// A helper function for reading the XML for a single image.
		/// </summary>
		/// <param name="node">The XmlNode node for which to read the XML.</param>
		/// <returns>An image object read from the xml.</returns>
		protected virtual Image ReadImage(XmlNode node)
		{
			int id;
			XmlAttribute attr = node.Attributes["index"];
			if (attr != null && int.TryParse(attr.Value, out id))
			{
				// return the image we've already read:
				return _images[id];
			}
			else
			{
				// we read it fresh:
				Image image = (Image)ReadBinaryValue(node);

				_images.Add(image);

				return image;
			}
		}

		/// <summary>
		/// Returns the key (the style's text) for the specified style.
		/// </summary>
		/// <param name="item">The object to return the key for.</param>
		/// <returns>The key of the specified style.</returns>
		protected override string GetKeyForItem(TextStyle item)
		{
			return item.Text;
		}

		//
		// Some private helper methods:
		//
		private void WriteStyle(XmlWriter writer, TextStyle dis, List<Image> images, TextStyle compareTo)
		{
			PropertyInfo[] props = GetProperties();
			object val;
			object compareVal;

			object[] attributes;

			TypeConverter converter;
			string output;
			List<PropertyInfo> nested = new List<PropertyInfo>();

			foreach (PropertyInfo pi in props)
			{
				val = pi.GetValue(dis, _emptyArr);

				if (val == null)
					continue;

				compareVal = null;

				if (compareTo != null)
				{
					compareVal = pi.GetValue(compareTo, _emptyArr);
				}
				else
				{
					attributes = pi.GetCustomAttributes(typeof(DefaultValueAttribute), true);

					if (attributes.Length > 0)
					{
						compareVal = ((DefaultValueAttribute)attributes[0]).Value;
					}
				}

				if (Object.Equals(val, compareVal))
					continue;

				if (pi.PropertyType == typeof(Image))
				{
					WriteImageElement(writer, pi.Name, (Image)val);
				}
				else if (pi.PropertyType == typeof(TextStyle))
				{
					if (compareTo == null)
					{
						// nested styles are written after the other properties, in the order they are read back
						nested.Add(pi);
					}
				}
				else
				{
					converter = GetConverter(pi);

					output = converter.ConvertToInvariantString(val);

					writer.WriteElementString(pi.Name, output);
				}
			}

			foreach (PropertyInfo pi in nested)
			{
				writer.WriteStartElement(pi.Name);

				WriteStyle(writer, (TextStyle)pi.GetValue(dis, _emptyArr), images, dis);

				writer.WriteEndElement();
			}
		}

		private TextStyle ReadStyle(XmlNode dsNode, List<Image> images, TextStyle value)
		{
			TextStyle dis = value != null ? value.Clone() : new TextStyle();

			dis.Locked = false;

			dis.Text = string.Empty;

			bool locked = false;

			XmlAttribute attr = dsNode.Attributes["name"];
			if (attr != null && value == null)
			{
				// only a top level TextStyle (not properties of a TextStyle) would have a name attribute:
				dis.Text = attr.Value;
			}

			XmlNode propNode;
			PropertyInfo[] props = GetProperties();
			foreach (PropertyInfo pi in props)
			{
				propNode = dsNode.SelectSingleNode(pi.Name);

				if (propNode == null)
					continue;

				if (pi.PropertyType == typeof(Image))
				{
					Image image = ReadImage(propNode);

					pi.SetValue(dis, image, _emptyArr);
				}
				else if (pi.PropertyType == typeof(Thickness))
				{
					pi.SetValue(dis, new ThicknessConverter().ConvertFromInvariantString(propNode.InnerText), _emptyArr);
				}
				else if (pi.PropertyType == typeof(TextStyle))
				{
					// nested styles are read below
				}
				else
				{
					if (pi.Name == "Locked")
					{
						// don't call the set method just yet, because this object may have nested styles that it may
						// need to read from the xml:
						TypeConverter boolConverter = TypeDescriptor.GetConverter(typeof(Boolean));
						locked = (bool)boolConverter.ConvertFromInvariantString(propNode.InnerText);
					}
					else
					{
						TypeConverter converter = GetConverter(pi);

						pi.SetValue(dis, converter.ConvertFromInvariantString(propNode.InnerText), _emptyArr);
					}
				}
			}

			if (value == null)
			{
				XmlNode childNode;
				TextStyle childStyle;
				foreach (PropertyInfo pi in props)
				{
					if (pi.PropertyType == typeof(TextStyle))
					{
						childNode = dsNode.SelectSingleNode(pi.Name);
						if (childNode != null)
						{
							childStyle = ReadStyle(childNode, images, dis);
							pi.SetValue(dis, childStyle, _emptyArr);
						}
					}
				}
				dis.Locked = locked;
			}

			return dis;
		}

		private static PropertyInfo[] GetProperties()
		{
			if (_styleProperties == null)
			{
				List<PropertyInfo> l = new List<PropertyInfo>();

				foreach (PropertyInfo pi in typeof(TextStyle).GetProperties())
				{
					if (IsDesignable(pi))
					{
						l.Add(pi);
					}
				}

				_styleProperties = l.ToArray();
			}

			return _styleProperties;
		}

		private static bool IsDesignable(PropertyInfo pi)
		{
			if (!pi.CanRead || !pi.CanWrite)
			{
				return false;
			}

			object[] atts = pi.GetCustomAttributes(typeof(DesignerSerializationVisibilityAttribute), true);
			if (atts.Length > 0)
			{
				if (((DesignerSerializationVisibilityAttribute)atts[0]).Visibility == DesignerSerializationVisibility.Hidden)
				{
					return false;
				}
			}

			return true;
		}

		private static TypeConverter GetConverter(PropertyInfo pi)
		{
			object[] atts = pi.GetCustomAttributes(typeof(TypeConverterAttribute), true);

			if (atts.Length > 0)
			{
				TypeConverterAttribute attrib = (TypeConverterAttribute)atts[0];

				Type t = Type.GetType(attrib.ConverterTypeName);

				return (TypeConverter)Activator.CreateInstance(t);
			}

			return TypeDescriptor.GetConverter(pi.PropertyType);
		}

		/// <summary>
		/// Serializes the specified Object and writes it as base64 to the xml writer.
		/// </summary>
		/// <param name="writer">The xml writer to write to.</param>
		/// <param name="o">An object that supports serialization.</param>
		protected static void WriteBinaryValue(XmlWriter writer, object o)
		{
			//Get an outbound buffer to hold the serialobject
			MemoryStream buffer = new MemoryStream();

			//Instantiate a Formatter that will serialize the object hierarchy for the control.
			BinaryFormatter formatter = new BinaryFormatter();

			//Perform the actual Serialization routine using the information supplied.
			formatter.Serialize(buffer, o);

			writer.WriteBase64(buffer.GetBuffer(), 0, (int)buffer.Length);
		}

		/// <summary>
		/// Restores a serialized object from its base64 encoded content.
		/// </summary>
		/// <param name="node">The xml node containing the base64 encoded object</param>
		/// <returns>The restored Object.</returns>
		protected static object ReadBinaryValue(XmlNode node)
		{
			// Convert the XmlElement data into a Serialized bytearray

			byte[] binaryContent = Convert.FromBase64String(node.InnerText);

			// Create an unbound inbound buffer memory stream
			MemoryStream buffer = new MemoryStream(binaryContent);

			//Instantiate a Formatter that will deserialize the object hierarchy
			BinaryFormatter formatter = new BinaryFormatter();

			// only image types may be restored
			formatter.Binder = new ImageBinder();

			// Restore the object and return it.
			return formatter.Deserialize(buffer);
		}

		private sealed class ImageBinder : SerializationBinder
		{
			public override Type BindToType(string assemblyName, string typeName)
			{
				if (assemblyName == null || !assemblyName.StartsWith("System.Drawing,", StringComparison.Ordinal))
				{
					throw new SerializationException("Unexpected type in theme data: " + typeName);
				}

				Type type = Type.GetType(typeName + ", " + assemblyName, false);
				if (type == null || !typeof(Image).IsAssignableFrom(type))
				{
					throw new SerializationException("Unexpected type in theme data: " + typeName);
				}

				return type;
			}
		}
	}
}

/*
 * Stores user settings as strings under a per-user registry key built from two fixed names, and
 * reads them back as strings, integers, points, sizes and string lists. Each setter formats its
 * value as text. Each getter reads that text and parses it with the matching Parse method. A
 * getter returns the caller's default when the name is empty, the value is missing or empty, or
 * parsing fails, so writers and readers must agree on the "a, b" and ", "-joined formats.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Microsoft.Win32;

namespace FenleLia.Utilities
{
	public class RegistryInterface
	{
		/// <summary>
		/// The path is relative to HKEY_CURRENT_USER, where every setter and getter opens it.
		/// </summary>
		public string GetRegistryPath()
		{
			return String.Format(@"Software\{0}\{1}", this.CompanyName, this.ApplicationName);
		}
		
		// Set values
		public void SetSetting(string name, string value)
		{
			// A null value writes nothing and leaves any stored value in place. An empty string is
			// written, but the getters treat it as missing and return their default.
			if (!String.IsNullOrEmpty(name) && (value != null))
			{
				using (RegistryKey registryKey = Registry.CurrentUser.CreateSubKey(GetRegistryPath())) registryKey.SetValue(name, value);
			}
		}
		public void SetSetting(string name, int value)
		{
			if (!String.IsNullOrEmpty(name))
			{
				using (RegistryKey registryKey = Registry.CurrentUser.CreateSubKey(GetRegistryPath())) registryKey.SetValue(name, String.Format("{0}", value));
			}
		}
		public void SetSetting(string name, Point value)
		{
			if (!String.IsNullOrEmpty(name))
			{
				using (RegistryKey registryKey = Registry.CurrentUser.CreateSubKey(GetRegistryPath())) registryKey.SetValue(name, String.Format("{0}, {1}", value.X, value.Y));
			}
		}
		public void SetSetting(string name, Size value)
		{
			if (!String.IsNullOrEmpty(name))
			{
				using (RegistryKey registryKey = Registry.CurrentUser.CreateSubKey(GetRegistryPath())) registryKey.SetValue(name, String.Format("{0}, {1}", value.Width, value.Height));
			}
		}
		public void SetSetting(string name, List<string> value)
		{
			// A null or empty list writes nothing, so an older stored list survives. Items are
			// split back on commas, so ["a,b", "c"] reads back as ["a", "b", "c"].
			if (!String.IsNullOrEmpty(name) && (value != null) && (value.Count > 0))
			{
				using (RegistryKey registryKey = Registry.CurrentUser.CreateSubKey(GetRegistryPath()))
				{
					string combinedValue = String.Join(", ", value);
					registryKey.SetValue(name, combinedValue);
				}
			}
		}
		
		// Get values
		public string GetSetting(string name, string value)
		{
			if (!String.IsNullOrEmpty(name))
			{
				// The cast expects a string value, which is what every setter here writes.
				// CreateSubKey also creates the key if it does not exist yet.
				string returnValue = (string) Registry.CurrentUser.CreateSubKey(GetRegistryPath()).GetValue(name);
				if (String.IsNullOrEmpty(returnValue))
				{
					return value;
				}
				return returnValue;
			}
			return value;
		}
		public int GetSetting(string name, int value)
		{
			if (!String.IsNullOrEmpty(name))
			{
				string returnValue = (string) Registry.CurrentUser.CreateSubKey(GetRegistryPath()).GetValue(name);
				if (String.IsNullOrEmpty(returnValue))
				{
					return value;
				}
				return this.ParseInteger(returnValue, value);
			}
			return value;
		}
		public Point GetSetting(string name, Point value)
		{
			if (!String.IsNullOrEmpty(name))
			{
				string returnValue = (string) Registry.CurrentUser.CreateSubKey(GetRegistryPath()).GetValue(name);
				if (String.IsNullOrEmpty(returnValue))
				{
					return value;
				}
				return this.ParsePoint(returnValue, value);
			}
			return value;
		}
		public Size GetSetting(string name, Size value)
		{
			if (!String.IsNullOrEmpty(name))
			{
				string returnValue = (string) Registry.CurrentUser.CreateSubKey(GetRegistryPath()).GetValue(name);
				if (String.IsNullOrEmpty(returnValue))
				{
					return value;
				}
				return this.ParseSize(returnValue, value);
			}
			return value;
		}
		public List<string> GetSetting(string name, List<string> value)
		{
			if (!String.IsNullOrEmpty(name))
			{
				string combinedValue = (string) Registry.CurrentUser.CreateSubKey(GetRegistryPath()).GetValue(name);
				if (String.IsNullOrEmpty(combinedValue))
				{
					return value;
				}
				// Splitting on both ", " and "," accepts text with or without the space, and
				// RemoveEmptyEntries drops blanks, so "a,,b" yields ["a", "b"].
				return combinedValue.Split(new string[] { ", ", "," }, StringSplitOptions.RemoveEmptyEntries).ToList();
			}
			return value;
		}
		
		// Parse values
		public int ParseInteger(string value, int currentValue)
		{
			if (String.IsNullOrEmpty(value))
			{
				return currentValue;
			}

			// Non-numeric or out-of-range text such as "12x" or "3000000000" makes Int32.Parse
			// throw, and either case falls back to currentValue.
			try
			{
				return Int32.Parse(value);
			}
			catch
			{
				return currentValue;
			}
		}
		public Point ParsePoint(string value, Point currentValue)
		{
			if (String.IsNullOrEmpty(value))
			{
				return currentValue;
			}

			try
			{
				// For "10, 20" the parts are "10" and " 20", trimmed to 10 and 20. A single part
				// like "10" fails at strs[1] and returns currentValue, and any parts after the
				// second are ignored.
				string[] strs = value.Split(new char[] { ',' });
				
				int x = Int32.Parse(strs[0].Trim());
				int y = Int32.Parse(strs[1].Trim());
				Point point = new Point(x, y);
				return point;
			}
			catch
			{
				return currentValue;
			}
		}
		public Size ParseSize(string value, Size currentValue)
		{
			if (String.IsNullOrEmpty(value))
			{
				return currentValue;
			}

			try
			{
				string[] strs = value.Split(new char[] { ',' });

				int width = Int32.Parse(strs[0].Trim());
				int height = Int32.Parse(strs[1].Trim());
				Size size = new Size(width, height);
				return size;
			}
			catch
			{
				return currentValue;
			}
		}
		public bool IsSettingDefined(string name)
		{
			// True only when the name and the stored text are both non-empty, the same emptiness
			// test the getters apply before parsing.
			if (!String.IsNullOrEmpty(name) && !String.IsNullOrEmpty((string) Registry.CurrentUser.CreateSubKey(GetRegistryPath()).GetValue(name)))
			{
				return true;
			}
			return false;
		}
		
		private string CompanyName = "Contoso Ltd";
		private string ApplicationName = "Renroria Manager";
	}
}

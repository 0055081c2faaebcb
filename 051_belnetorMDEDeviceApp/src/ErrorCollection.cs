/*
 * Gathers numbered errors and warnings in one exception object so that several problems can be
 * reported together. Each AddErr overload runs the description through Tools.Replace before
 * storing it, and Description joins the stored texts into one multi-line message.
 */
using System;
using System.Collections;

namespace belnetor.MDE.Device.App
{
	public class ErrorCollection: Exception
	{
		internal class ErrorItem
		{
			internal int Number;
			internal bool Warning;
			internal string Description;
			internal string Source;
			public ErrorItem()
			{
			}
		}

		internal ArrayList ErrList;
		public ErrorCollection()
		{
			ErrList= new ArrayList();
		}

		internal void Clear()
		{
			ErrList= new ArrayList();
		}

		internal string Description()
		{
			// An empty list yields an empty string.
			string Desc = String.Empty;
			ErrorItem ErrItem;
			for (int i=0; i<ErrList.Count; i++)
			{
				ErrItem = (ErrorItem) ErrList[i];
				if (i==0) Desc+= "\r\n" + ErrItem.Description;
				else
				{
					Desc+= "\r\n->\t" + ErrItem.Description;
					// The check runs after appending, so at most seven descriptions appear; "und
					// weitere." is added once a seventh exists, even if there are no more.
					if (i>5)
					{
						Desc+= "\r\n->\tund weitere.";
						break;
					}
				}

			}
			return Desc;
		}

		internal ErrorItem AddErr(int Number, bool Warning, string Description, string Source, string Replace)
		{
			ErrorItem ErrItem= new ErrorItem();
			Description = Tools.Replace(Description,Replace);
			ErrItem.Number = Number;
			ErrItem.Description = Description;

			ErrItem.Warning = Warning;
			ErrItem.Source = Source;
			ErrList.Add(ErrItem);

			return ErrItem;
		}

		internal ErrorItem AddErr(int Number, bool Warning, string Description, string Source, string[] ReplaceItem)
		{
			ErrorItem ErrItem = new ErrorItem();
			Description = Tools.Replace(Description,ReplaceItem);
			ErrItem.Number = Number;
			ErrItem.Description = Description;

			ErrItem.Warning = Warning;
			ErrItem.Source = Source;
			ErrList.Add(ErrItem);

			return ErrItem;
		}
	}




}

using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Drawing.Imaging;

namespace BRIVABEX.Helpers
	{
	internal class ImageHelper
		{
		internal ImageHelper()
			{

			}
		internal static Image LoadImageFromFile(string image_fullpath)
			{
			Image im=null;
			try
				{
				im = Image.FromFile( image_fullpath );
				return im;
				}
			catch
				{
				}
			FileStream fstream=null;
			Image im1=null;
			MemoryStream imstream=null;
			try
				{
				fstream = new FileStream(image_fullpath,FileMode.Open,FileAccess.Read) ;
				im1 =Image.FromStream(fstream );
				imstream = new MemoryStream();
				im1.Save(imstream,ImageFormat.Png);
				im = Image.FromStream(imstream);

				}
			catch
				{
				}
			try
				{
				if(fstream!=null)
					{
					fstream.Close();
					fstream.Dispose();
					}
				if(im1!=null)
					{

					im1.Dispose();
					}
				if(imstream!=null)
					{
					imstream.Close();
					imstream.Dispose();
					}
				}
			catch
				{
				}
			if(im!=null)
				{
				return im;
				}
			bool IsIconFile=true;
			Bitmap bmap=null;
			try
				{
				bmap = new Bitmap(image_fullpath);
				if(bmap.RawFormat.Guid != ImageFormat.Icon.Guid)
					IsIconFile=false;
				}
			catch
				{
				bmap=null;
				}
			try
				{
				if(bmap!=null)
					bmap.Dispose();
				}
			catch
				{
				}
			Icon ico=null;
			ImageList imlist=null;
			try
				{
				if(IsIconFile)
					{
					imlist = new ImageList();
					imlist.ColorDepth = ColorDepth.Depth32Bit;
					imlist.ImageSize = new Size(16,16);
					ico = new Icon(image_fullpath);
					imlist.Images.Add(Icon.FromHandle(ico.Handle));
					im = imlist.Images[0];
					}

				}
			catch
				{
				}	
			try
				{
				if(ico!=null)
					{
		
					ico.Dispose();
					}
				if(imlist!=null)
					{
					imlist.Dispose();
					}
				}
			catch
				{
				}
			if( im != null)
				return im;
			return null;
			}
		}
	}

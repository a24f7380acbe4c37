<%@ Page Language="C#" Inherits="DaltaRia.Framework.Common.UserInterface.Initialization" %>
